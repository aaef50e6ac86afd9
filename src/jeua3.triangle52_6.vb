Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs for every button release on the tile, so each drop repeats the full scan of all tile
    ''' names against Panel1.Controls.
    ''' </summary>
    Private Sub triangle52_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_6.MouseUpEvent
        ' A right click (button code 2) hides this tile and shows triangle52_1 in front of the
        ' other controls, then stops, so no snapping is attempted. Visible = 1 becomes True
        ' through the implicit conversion.
        If e.button = 2 Then Me.triangle52_6.Visible = False : Me.triangle52_1.Visible = 1 : Me.triangle52_1.BringToFront() : Exit Sub
        ' Only a left release ends the drag state, so the drag code driven by _mouseDown stops
        ' moving the tile after a left click.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on each drop. Each trg flag says which of the three
        ' placements succeeded, and the matching trd/trh flags say whether a second or third
        ' neighbour also touched. Stale values from an earlier drop would otherwise add rows to
        ' the window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values carried by this tile's own edges. Each one is paired with a neighbour's
        ' value below, and the pairing follows the key letter read from the neighbour: its "d"
        ' value goes with chiffre1g, its "g" value with chiffre1d, and its "b" value with
        ' chiffre1h.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 4


        ' First placement: looks for a placed odd tile whose right-hand slot this tile was dropped
        ' near. Names run from triangle1_1 to triangle61_5 in steps of 2 on the second number, and
        ' each name is searched for in Panel1.Controls by Name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Built name, e.g. a = 12 and b = 3 gives "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled tiles are those already fixed in place, as this handler itself
                        ' disables a tile once it snaps. The Top test only accepts drops whose top
                        ' is higher than socle1's top by at least one tile height
                        ' (triangle1_1.Height).
                        If ctrl.Enabled = 0 And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the 8 letters of "triangle". For
                            ' "triangle12_3" the key becomes "coul12_3d", naming the colour
                            ' variable of that tile's "d" side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1 and leaves its result in couleur,
                            ' which the test below uses. The call runs for every placed odd tile,
                            ' whether or not it is close to this one.
                            couleur_triangle()
                            ' Tolerance of ±10 px around the point 30 px right of the placed tile,
                            ' at the same Top. Example: ctrl at Left 100, Top 200 accepts this
                            ' tile anywhere from Left 120 to 140 and Top 190 to 210.
                            If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And triangle52_6.Left - (ctrl.Left + 30) <= 10 And triangle52_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A colour code from 1 to 4 is accepted on this side. Any other
                                ' value counts as a colour mismatch and rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the key in chiffre and leaves the number in
                                    ' chiffred. It is copied at once because later chiffrage calls
                                    ' overwrite the shared result variables.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the tile exactly to the slot, so the exact-equality
                                    ' neighbour tests that follow can match pixel for pixel.
                                    triangle52_6.Top = ctrl.Top
                                    triangle52_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Other drops then treat
                                    ' it as a fixed neighbour, and the rejection paths below set
                                    ' it back to True.
                                    triangle52_6.Enabled = False
                                    ' Marks the first placement as found, which enables the extra
                                    ' neighbour scans and the window for this case and skips the
                                    ' other two placements.
                                    trg1 = 1

                                Else
                                    ' Colour mismatch sends the tile back to triangle52_1's
                                    ' position and stops. The flags stay 0, so no window opens and
                                    ' the counter is unchanged.
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first placement: an odd tile sitting exactly 30 px to the right
        ' of the snapped tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = 0 Then
                                ' Uses the neighbour's "g" key, because it touches this tile from
                                ' the other side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match is required here, unlike the ±10 tolerance of the
                                ' snap, because both tiles now sit on exact slot positions.
                                If triangle52_6.Left + 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                    ' Only codes 1 and 4 are accepted for this side. Any other
                                    ' code undoes the placement and re-enables the tile.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Saved for the second row of the calculation window,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        ' Re-enabling is needed because the snap above disabled
                                        ' the tile. Otherwise it would stay marked as placed at
                                        ' its fallback position.
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for the first placement: an odd tile exactly 53 px above, at the same
        ' Left, matched through its "b" key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                    ' Only codes 3 and 4 are accepted for this side, so a touching
                                    ' tile with another code undoes the whole drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Saved for the third row, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Collision check against even-numbered tiles (second number 2, 4 or 6). If a placed one
        ' already sits exactly where this tile ended up, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = 0 Then
                            ' The name test excludes this tile itself, which is also disabled and
                            ' at its own position after a snap.
                            If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle52_6") Then
                                ' Enabled is set to True twice here, once before and once after
                                ' the move. The net effect is that the tile returns to the
                                ' triangle52_1 spot, re-enabled, with no window shown.
                                triangle52_6.Enabled = True
                                triangle52_6.Top = triangle52_1.Top
                                triangle52_6.Left = triangle52_1.Left
                                triangle52_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Opens a new calculseul window per successful placement and fills one row per touching
        ' neighbour. Rows 1, 2 and 3 use the chiffre1/2, chiffre3/4 and chiffre5/6 boxes with the
        ' signe1 to signe3 labels.
        If trg1 = 1 Then
            Dim chiffre1 As New calculseul
            chiffre1.Show()

            ' The operation codes: 1 is addition, shown in fixed order.
            If operation = 1 Then
                chiffre1.chiffre1.Text = chiffre2d
                chiffre1.chiffre2.Text = chiffre1g
                chiffre1.signe1.Text = "+"
            Else
                ' Code 2 is subtraction. The operand that compares greater goes first, e.g. 3 and
                ' 6 are shown as 6 - 3. On a tie the else branch puts chiffre1g first, which shows
                ' the same pair either way.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        chiffre1.chiffre1.Text = chiffre2d
                        chiffre1.chiffre2.Text = chiffre1g
                    Else
                        chiffre1.chiffre1.Text = chiffre1g
                        chiffre1.chiffre2.Text = chiffre2d
                    End If
                    chiffre1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Code 3 is multiplication in random order. Rnd is in [0,1), so 2*Rnd()+1
                        ' is in [1,3) and Int gives 1 or 2, picking either order with about equal
                        ' chance.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            chiffre1.chiffre1.Text = chiffre2d
                            chiffre1.chiffre2.Text = chiffre1g
                        Else
                            chiffre1.chiffre1.Text = chiffre1g
                            chiffre1.chiffre2.Text = chiffre2d
                        End If
                        chiffre1.signe1.Text = "x"
                    Else
                        ' Code 4 is division, with the operand that compares greater as the
                        ' dividend, as for subtraction. Any code outside 1 to 4 leaves the row's
                        ' boxes and sign untouched.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                chiffre1.chiffre1.Text = chiffre2d
                                chiffre1.chiffre2.Text = chiffre1g
                            Else
                                chiffre1.chiffre1.Text = chiffre1g
                                chiffre1.chiffre2.Text = chiffre2d
                            End If
                            chiffre1.signe1.Text = ":"

                        End If
                    End If
                End If

            End If
            ' The second row is filled only when the right-hand neighbour was found, using the
            ' same four operation rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    chiffre1.chiffre3.Text = chiffre3g
                    chiffre1.chiffre4.Text = chiffre1d
                    chiffre1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Same greater-first rule as row one, so the subtraction and division
                        ' shown never start with the operand that compares smaller.
                        If chiffre3g > chiffre1d Then
                            chiffre1.chiffre3.Text = chiffre3g
                            chiffre1.chiffre4.Text = chiffre1d
                        Else
                            chiffre1.chiffre3.Text = chiffre1d
                            chiffre1.chiffre4.Text = chiffre3g
                        End If
                        chiffre1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                chiffre1.chiffre3.Text = chiffre3g
                                chiffre1.chiffre4.Text = chiffre1d
                            Else
                                chiffre1.chiffre3.Text = chiffre1d
                                chiffre1.chiffre4.Text = chiffre3g
                            End If
                            chiffre1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    chiffre1.chiffre3.Text = chiffre3g
                                    chiffre1.chiffre4.Text = chiffre1d
                                Else
                                    chiffre1.chiffre3.Text = chiffre1d
                                    chiffre1.chiffre4.Text = chiffre3g
                                End If
                                chiffre1.signe2.Text = ":"

                            End If
                        End If
                    End If

                End If
            End If
            ' The third row uses the neighbour above, chiffre4b, paired with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    chiffre1.chiffre5.Text = chiffre4b
                    chiffre1.chiffre6.Text = chiffre1h
                    chiffre1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            chiffre1.chiffre5.Text = chiffre4b
                            chiffre1.chiffre6.Text = chiffre1h
                        Else
                            chiffre1.chiffre5.Text = chiffre1h
                            chiffre1.chiffre6.Text = chiffre4b
                        End If
                        chiffre1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                chiffre1.chiffre5.Text = chiffre4b
                                chiffre1.chiffre6.Text = chiffre1h
                            Else
                                chiffre1.chiffre5.Text = chiffre1h
                                chiffre1.chiffre6.Text = chiffre4b
                            End If
                            chiffre1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    chiffre1.chiffre5.Text = chiffre4b
                                    chiffre1.chiffre6.Text = chiffre1h
                                Else
                                    chiffre1.chiffre5.Text = chiffre1h
                                    chiffre1.chiffre6.Text = chiffre4b
                                End If
                                chiffre1.signe3.Text = ":"

                            End If
                        End If
                    End If

                End If
            End If
            ' A row with no neighbour has both operands and its result box set to "/". The result
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                chiffre1.chiffre3.Text = "/"
                chiffre1.chiffre4.Text = "/"
                chiffre1.resultat2.Text = "/"
                chiffre1.resultat2.Enabled = 0
            End If
            ' The same blanking is applied to the third row when no tile touched from above.
            If trh1 = 0 Then
                chiffre1.chiffre5.Text = "/"
                chiffre1.chiffre6.Text = "/"
                chiffre1.resultat3.Text = "/"
                chiffre1.resultat3.Enabled = 0
            End If
            ' With only the first row in use there is nothing to add up, so the total box is also
            ' blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                chiffre1.total.Text = "/"
                chiffre1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets a multiplier label: nombrechiffre
            ' followed by " x" in front of each operand. Rows that were blanked keep their labels
            ' untouched.
            If chiffremultiple = 1 Then
                chiffre1.m1.Text = nombrechiffre & " x"
                chiffre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    chiffre1.m3.Text = nombrechiffre & " x"
                    chiffre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    chiffre1.m5.Text = nombrechiffre & " x"
                    chiffre1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' suite pour triangle gauche

        If trg1 = 0 Then
            ' Second placement, tried only when the first failed: this tile's slot lies 30 px left
            ' of a placed odd tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed tile's "g" key is read here, the side facing a tile
                                ' on its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px tolerance, centred on ctrl.Left - 30. Example: ctrl
                                ' at Left 100 accepts Left 60 to 80.
                                If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And triangle52_6.Left - (ctrl.Left - 30) <= 10 And triangle52_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 1 and 4 are accepted, the same set as for a "g"
                                    ' side in the first placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_6.Top = ctrl.Top
                                        triangle52_6.Left = ctrl.Left - 30
                                        triangle52_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement. Its reader lies
                                        ' outside this handler.
                                        gauche = 1
                                    Else
                                        ' Colour mismatch: the tile returns to triangle52_1's
                                        ' position and the handler stops without re-enabling,
                                        ' since the tile was not yet disabled on this path.
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Second neighbour for the left-side placement: an odd tile exactly 30 px further
            ' left, read through its "d" key (codes 1 to 4).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact position equality, valid because the tile has already
                                    ' been snapped.
                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept for row two, paired with chiffre1g in the
                                            ' window.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour: an odd tile exactly 53 px above, through its "b" key, as in the
            ' first placement.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then
                                    ' The "b" side again accepts only codes 3 or 4 below. Any
                                    ' other code undoes the drop.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Same collision check against placed even tiles. It runs even when the second
            ' placement failed, so a tile lying exactly on a placed even tile is sent back either
            ' way.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then
                                ' Self is excluded by name, as in the first collision check.
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle52_6") Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the left-side placement. Row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g, and row three chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim chiffre2 As New calculseul
                chiffre2.Show()

                If operation = 1 Then
                    chiffre2.chiffre1.Text = chiffre2g
                    chiffre2.chiffre2.Text = chiffre1d
                    chiffre2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Greater-first ordering for subtraction, so the displayed difference does
                        ' not start with the operand that compares smaller.
                        If chiffre2g > chiffre1d Then
                            chiffre2.chiffre1.Text = chiffre2g
                            chiffre2.chiffre2.Text = chiffre1d
                        Else
                            chiffre2.chiffre1.Text = chiffre1d
                            chiffre2.chiffre2.Text = chiffre2g
                        End If
                        chiffre2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                chiffre2.chiffre1.Text = chiffre2g
                                chiffre2.chiffre2.Text = chiffre1d
                            Else
                                chiffre2.chiffre1.Text = chiffre1d
                                chiffre2.chiffre2.Text = chiffre2g
                            End If
                            chiffre2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    chiffre2.chiffre1.Text = chiffre2g
                                    chiffre2.chiffre2.Text = chiffre1d
                                Else
                                    chiffre2.chiffre1.Text = chiffre1d
                                    chiffre2.chiffre2.Text = chiffre2g
                                End If
                                chiffre2.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Row two appears only when the tile further left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        chiffre2.chiffre3.Text = chiffre3d
                        chiffre2.chiffre4.Text = chiffre1g
                        chiffre2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Same greater-first rule for the second pair.
                            If chiffre3d > chiffre1g Then
                                chiffre2.chiffre3.Text = chiffre3d
                                chiffre2.chiffre4.Text = chiffre1g
                            Else
                                chiffre2.chiffre3.Text = chiffre1g
                                chiffre2.chiffre4.Text = chiffre3d
                            End If
                            chiffre2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    chiffre2.chiffre3.Text = chiffre3d
                                    chiffre2.chiffre4.Text = chiffre1g
                                Else
                                    chiffre2.chiffre3.Text = chiffre1g
                                    chiffre2.chiffre4.Text = chiffre3d
                                End If
                                chiffre2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        chiffre2.chiffre3.Text = chiffre3d
                                        chiffre2.chiffre4.Text = chiffre1g
                                    Else
                                        chiffre2.chiffre3.Text = chiffre1g
                                        chiffre2.chiffre4.Text = chiffre3d
                                    End If
                                    chiffre2.signe2.Text = ":"

                                End If
                            End If
                        End If

                    End If
                End If
                ' Row three appears only when the tile above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        chiffre2.chiffre5.Text = chiffre4b
                        chiffre2.chiffre6.Text = chiffre1h
                        chiffre2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                chiffre2.chiffre5.Text = chiffre4b
                                chiffre2.chiffre6.Text = chiffre1h
                            Else
                                chiffre2.chiffre5.Text = chiffre1h
                                chiffre2.chiffre6.Text = chiffre4b
                            End If
                            chiffre2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    chiffre2.chiffre5.Text = chiffre4b
                                    chiffre2.chiffre6.Text = chiffre1h
                                Else
                                    chiffre2.chiffre5.Text = chiffre1h
                                    chiffre2.chiffre6.Text = chiffre4b
                                End If
                                chiffre2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        chiffre2.chiffre5.Text = chiffre4b
                                        chiffre2.chiffre6.Text = chiffre1h
                                    Else
                                        chiffre2.chiffre5.Text = chiffre1h
                                        chiffre2.chiffre6.Text = chiffre4b
                                    End If
                                    chiffre2.signe3.Text = ":"

                                End If
                            End If
                        End If

                    End If
                End If
                ' Unused rows are blanked with "/" and their result boxes disabled, as in the
                ' first window.
                If trd2 = 0 Then
                    chiffre2.chiffre3.Text = "/"
                    chiffre2.chiffre4.Text = "/"
                    chiffre2.resultat2.Text = "/"
                    chiffre2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    chiffre2.chiffre5.Text = "/"
                    chiffre2.chiffre6.Text = "/"
                    chiffre2.resultat3.Text = "/"
                    chiffre2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    chiffre2.total.Text = "/"
                    chiffre2.total.Enabled = False
                End If
                ' Multiplier labels as in the first window, added only for rows that were filled.
                If chiffremultiple = 1 Then
                    chiffre2.m1.Text = nombrechiffre & " x"
                    chiffre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        chiffre2.m3.Text = nombrechiffre & " x"
                        chiffre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        chiffre2.m5.Text = nombrechiffre & " x"
                        chiffre2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' suite pour triangle bas

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement worked: this tile hangs 53
            ' px below a placed odd tile, at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Reads the upper tile's "b" key, the side facing down towards
                                ' this tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Tolerance of ±10 px around Top = ctrl.Top + 53 and Left =
                                ' ctrl.Left. Example: ctrl at Top 200 accepts Top 243 to 263.
                                If triangle52_6.Top - ctrl.Top - 53 <= 10 And triangle52_6.Top - ctrl.Top - 53 >= -10 And triangle52_6.Left - ctrl.Left <= 10 And triangle52_6.Left - ctrl.Left >= -10 Then
                                    ' Only codes 3 or 4 are accepted, the same set used for every
                                    ' "b" side.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly 53 px below the matched tile.
                                        triangle52_6.Top = ctrl.Top + 53
                                        triangle52_6.Left = ctrl.Left
                                        triangle52_6.Enabled = False
                                        ' Marks the third placement as found, which enables the
                                        ' side-neighbour scans and the window for this case.
                                        trg3 = 1

                                    Else
                                        ' Mismatch on the upper edge: the tile goes back to
                                        ' triangle52_1's position and nothing is recorded.
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' First side neighbour for the hanging tile: an odd tile exactly 30 px to the left,
            ' through its "d" key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works because the snap above placed the tile
                                    ' on whole slot coordinates.
                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                        ' Any code from 1 to 4 is accepted for a "d" side.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Stored in chiffre3d, the same variable the left-side
                                            ' placement uses for row two.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Second side neighbour: an odd tile exactly 30 px to the right, through its "g" key.
            ' Its result is stored in row three's flag trh3, even though the tile is beside this
            ' one rather than above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = 0 Then
                                    ' The "g" key is read because that side faces left, towards
                                    ' this tile.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Exact equality, as for the left neighbour.
                                    If triangle52_6.Left + 30 = ctrl3.Left And triangle52_6.Top = ctrl3.Top Then
                                        ' Codes 1 or 4 only. Anything else undoes the whole
                                        ' placement and re-enables the tile.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Row three of this window pairs chiffre4g with
                                            ' chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Collision check against placed even tiles, identical to the two earlier ones.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = 0 Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle52_6") Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the hanging placement. Row one pairs chiffre2b with chiffre1h, row two
            ' chiffre3d with chiffre1g, and row three chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim chiffre3 As New calculseul
                chiffre3.Show()

                If operation = 1 Then
                    chiffre3.chiffre1.Text = chiffre2b
                    ' chiffre1h is this tile's own value that pairs with a "b" side.
                    chiffre3.chiffre2.Text = chiffre1h
                    chiffre3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            chiffre3.chiffre1.Text = chiffre2b
                            chiffre3.chiffre2.Text = chiffre1h
                        Else
                            chiffre3.chiffre1.Text = chiffre1h
                            chiffre3.chiffre2.Text = chiffre2b
                        End If
                        chiffre3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                chiffre3.chiffre1.Text = chiffre2b
                                chiffre3.chiffre2.Text = chiffre1h
                            Else
                                chiffre3.chiffre1.Text = chiffre1h
                                chiffre3.chiffre2.Text = chiffre2b
                            End If
                            chiffre3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    chiffre3.chiffre1.Text = chiffre2b
                                    chiffre3.chiffre2.Text = chiffre1h
                                Else
                                    chiffre3.chiffre1.Text = chiffre1h
                                    chiffre3.chiffre2.Text = chiffre2b
                                End If
                                chiffre3.signe1.Text = ":"

                            End If
                        End If
                    End If

                End If
                ' Row two appears only when the left-side tile was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        chiffre3.chiffre3.Text = chiffre3d
                        ' chiffre1g is this tile's own value that pairs with a "d" side.
                        chiffre3.chiffre4.Text = chiffre1g
                        chiffre3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                chiffre3.chiffre3.Text = chiffre3d
                                chiffre3.chiffre4.Text = chiffre1g
                            Else
                                chiffre3.chiffre3.Text = chiffre1g
                                chiffre3.chiffre4.Text = chiffre3d
                            End If
                            chiffre3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    chiffre3.chiffre3.Text = chiffre3d
                                    chiffre3.chiffre4.Text = chiffre1g
                                Else
                                    chiffre3.chiffre3.Text = chiffre1g
                                    chiffre3.chiffre4.Text = chiffre3d
                                End If
                                chiffre3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        chiffre3.chiffre3.Text = chiffre3d
                                        chiffre3.chiffre4.Text = chiffre1g
                                    Else
                                        chiffre3.chiffre3.Text = chiffre1g
                                        chiffre3.chiffre4.Text = chiffre3d
                                    End If
                                    chiffre3.signe2.Text = ":"

                                End If
                            End If
                        End If

                    End If
                End If
                ' Row three uses the right-side tile found through trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        chiffre3.chiffre5.Text = chiffre4g
                        ' chiffre1d is this tile's own value that pairs with a "g" side.
                        chiffre3.chiffre6.Text = chiffre1d
                        chiffre3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                chiffre3.chiffre5.Text = chiffre4g
                                chiffre3.chiffre6.Text = chiffre1d
                            Else
                                chiffre3.chiffre5.Text = chiffre1d
                                chiffre3.chiffre6.Text = chiffre4g
                            End If
                            chiffre3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    chiffre3.chiffre5.Text = chiffre4g
                                    chiffre3.chiffre6.Text = chiffre1d
                                Else
                                    chiffre3.chiffre5.Text = chiffre1d
                                    chiffre3.chiffre6.Text = chiffre4g
                                End If
                                chiffre3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        chiffre3.chiffre5.Text = chiffre4g
                                        chiffre3.chiffre6.Text = chiffre1d
                                    Else
                                        chiffre3.chiffre5.Text = chiffre1d
                                        chiffre3.chiffre6.Text = chiffre4g
                                    End If
                                    chiffre3.signe3.Text = ":"

                                End If
                            End If
                        End If

                    End If
                End If
                ' Rows with no neighbour are blanked and their result boxes disabled, as in the
                ' other two windows.
                If trd3 = 0 Then
                    chiffre3.chiffre3.Text = "/"
                    chiffre3.chiffre4.Text = "/"
                    chiffre3.resultat2.Text = "/"
                    chiffre3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    chiffre3.chiffre5.Text = "/"
                    chiffre3.chiffre6.Text = "/"
                    chiffre3.resultat3.Text = "/"
                    chiffre3.resultat3.Enabled = 0
                End If
                ' With a single row the total is blanked and disabled as well.
                If trd3 = 0 And trh3 = 0 Then
                    chiffre3.total.Text = "/"
                    chiffre3.total.Enabled = False
                End If
                ' Multiplier labels go only on the rows actually filled.
                If chiffremultiple = 1 Then
                    chiffre3.m1.Text = nombrechiffre & " x"
                    chiffre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        chiffre3.m3.Text = nombrechiffre & " x"
                        chiffre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        chiffre3.m5.Text = nombrechiffre & " x"
                        chiffre3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement matched at all, e.g. the tile was dropped in open space or not high enough
        ' above socle1. It is parked at triangle52_1's position without a window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then triangle52_6.Top = triangle52_1.Top : triangle52_6.Left = triangle52_1.Left

        ' Each successful placement adds one to compteurtriangle and shows it in compteur.
        ' Rejected and colliding drops return earlier and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle += 1 : compteur.Text = compteurtriangle

    End Sub
End Class
