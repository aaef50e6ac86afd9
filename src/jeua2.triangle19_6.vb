' Handles the mouse release of the draggable triangle tile triangle19_6 on Panel1. It tries to
' attach the tile to a tile already placed on the board (a disabled odd-numbered triangle) and
' checks that the touching edges have accepted colour codes. When that works, it opens a
' calculseul window with one arithmetic exercise for each matched edge pair. Three attachment
' modes are tried in order (anchor to the left, anchor to the right, anchor above), and each later
' mode runs only when the earlier ones found no anchor. The handler works with couleur_triangle
' and chiffrage only through shared fields (couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb), so each key is set just before its call. Every rejected
' placement sends the tile back to triangle19_1's position.
Imports system.io
Imports system.text
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on each mouse release over this tile. Apart from the button-2 swap, the whole placement
    ''' check runs for any button value, because the button-1 test below only clears the drag flag
    ''' and does not end the handler.
    ''' </summary>
    Private Sub triangle19_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_6.MouseUpEvent


        ' Button 2 swaps this tile for triangle19_1 and brings that one to the front so it is not
        ' drawn under other tiles. The placement checks below do not run after the swap.
        If e.button = 2 Then
            triangle19_6.Visible = False
            triangle19_1.Visible = True
            triangle19_1.BringToFront()
            Exit Sub
        End If
        ' Only a button-1 release clears _mouseDown. The button-2 branch above exits before this
        ' point and leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trgN flags mark that mode N found its anchor; trdN and trhN mark that it also found
        ' its second and third neighbour. They are not declared in this method, so they are zeroed
        ' on every release; otherwise results from the previous release would leak into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values this tile puts against its neighbours. chiffre1g is always
        ' paired with a number read from a d key, chiffre1d with a number from a g key, and
        ' chiffre1h with a number from a b key, as the window-filling blocks below show.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1h = 2

        ' Mode 1 looks for a placed anchor that this tile sits just right of. Names are built from
        ' triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only. A generated name with no
        ' control of that name matches nothing in the inner loop and is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each generated name is compared with every control in Panel1, so one search
                ' makes 61 x 3 passes over the panel's controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already fixed on the board. The Top
                        ' test accepts only drops higher than socle1.Top minus one tile height
                        ' (triangle1_1.Height). Every mode uses the same test, so a lower drop
                        ' never anchors, and the tile goes back to triangle19_1's position.
                        If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle7_3" gives "7_3" and the key "coul7_3d". The length 12 is
                            ' only an upper bound on what is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every placed candidate, before the
                            ' distance test. The code reads couleur right after the call, so it
                            ' relies on this call setting couleur from the key in couleur1.
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 pixels around the slot 30
                            ' pixels right of the anchor. Example: with the anchor at Left 100,
                            ' Top 200 and a drop at Left 135, Top 195, the differences are 135 -
                            ' 130 = 5 and 195 - 200 = -5. Both are inside the window, so the tile
                            ' snaps to 130, 200.
                            If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left + 30) <= 10 And triangle19_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 are accepted on a d key. Code 4 is the only one
                                ' accepted by every edge test in this handler (d takes 2 or 4, g
                                ' takes 1 or 4, b takes 3 or 4).
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre. The handler then takes
                                    ' the result from chiffred for a d key, from chiffreg for a g
                                    ' key and from chiffreb for a b key.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required because the
                                    ' neighbour and occupancy searches below compare positions
                                    ' with strict equality, not with the 10-pixel window.
                                    triangle19_6.Top = ctrl.Top
                                    triangle19_6.Left = ctrl.Left + 30
                                    ' Disabling the tile puts it in the same placed state that
                                    ' these searches look for. This is also why the occupancy
                                    ' check has to exclude this tile by name.
                                    triangle19_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile back to triangle19_1's
                                    ' position and ends the release. No counter changes and no
                                    ' window opens.
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour for mode 1: a placed tile exactly 30 pixels right of this tile's
        ' snapped position, at the same Top, checked on its g key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the tile was snapped above. A
                                ' neighbour that is off by even one pixel is ignored, not
                                ' rejected.
                                If triangle19_6.Left + 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted on a g key. Any other code
                                    ' rejects the whole placement, even though the anchor edge
                                    ' already matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is not reset at the start of the handler, but
                                        ' it is read only when trd1 is 1, so an old value is never
                                        ' shown.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        ' Enabled is set back to True because the snap disabled
                                        ' the tile. Without this, the tile would be left unplaced
                                        ' but still marked as placed.
                                        triangle19_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour for mode 1: a placed tile exactly 53 pixels above, at the same Left,
        ' checked on its b key with codes 3 or 4. Its number goes to chiffre4b, the same field
        ' mode 2 uses.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle19_6.Top - 53 = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection path as for the second neighbour: back to
                                        ' triangle19_1's position, enabled again, and nothing
                                        ' counted.
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        triangle19_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check: a placed even-numbered tile (suffix 2, 4 or 6) at exactly this tile's
        ' position blocks the spot. It runs whether or not mode 1 found an anchor, and it runs
        ' after the neighbour search, so the numbers read above are dropped when it exits.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps this tile from blocking itself. It has suffix 6,
                            ' falls inside the 1 to 61 range, and is disabled after a snap.
                            If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then


                                ' Restores Enabled, because a snap in mode 1 may have disabled the
                                ' tile. Then the tile goes back home and the release ends without
                                ' counting.
                                triangle19_6.Enabled = True
                                triangle19_6.Top = triangle19_1.Top
                                triangle19_6.Left = triangle19_1.Left
                                triangle19_6.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Mode 1 succeeded. Row 1 of the window always uses the anchor pair (chiffre2d,
        ' chiffre1g). Rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful release. Show does not wait,
            ' so the handler keeps filling the window's fields after it appears.
            Dim axe3 As New calculseul()
            axe3.Show()
            ' operation picks the exercise type. Value 1 adds in fixed order, 2 subtracts and 4
            ' divides with the larger value first, and 3 multiplies in random order. Any other
            ' value leaves the operands and sign of row 1 unset.
            If operation = 1 Then
                axe3.chiffre1.Text = chiffre2d
                axe3.chiffre2.Text = chiffre1g
                axe3.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger value first keeps a subtraction from going below zero. With
                ' chiffre2d = 5 against chiffre1g = 9, the row reads 9 - 5. Equal values take the
                ' Else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    axe3.chiffre1.Text = chiffre2d
                    axe3.chiffre2.Text = chiffre1g
                Else
                    axe3.chiffre1.Text = chiffre1g
                    axe3.chiffre2.Text = chiffre2d
                End If
                axe3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    axe3.chiffre1.Text = chiffre2d
                    axe3.chiffre2.Text = chiffre1g
                Else
                    axe3.chiffre1.Text = chiffre1g
                    axe3.chiffre2.Text = chiffre2d
                End If

                axe3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the larger value becomes the dividend, so with positive values the
                ' quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    axe3.chiffre1.Text = chiffre2d
                    axe3.chiffre2.Text = chiffre1g
                Else
                    axe3.chiffre1.Text = chiffre1g
                    axe3.chiffre2.Text = chiffre2d
                End If
                axe3.signe1.Text = ":"
            End If

            ' Row 2 pairs the g number of the neighbour on the right (chiffre3g) with chiffre1d,
            ' under the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    axe3.chiffre3.Text = chiffre3g
                    axe3.chiffre4.Text = chiffre1d
                    axe3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule as row 1. For example, chiffre3g = 4 against
                    ' chiffre1d = 2 reads 4 - 2.
                    If chiffre3g > chiffre1d Then
                        axe3.chiffre3.Text = chiffre3g
                        axe3.chiffre4.Text = chiffre1d
                    Else
                        axe3.chiffre3.Text = chiffre1d
                        axe3.chiffre4.Text = chiffre3g
                    End If
                    axe3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        axe3.chiffre3.Text = chiffre3g
                        axe3.chiffre4.Text = chiffre1d
                    Else
                        axe3.chiffre3.Text = chiffre1d
                        axe3.chiffre4.Text = chiffre3g
                    End If

                    axe3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        axe3.chiffre3.Text = chiffre3g
                        axe3.chiffre4.Text = chiffre1d
                    Else
                        axe3.chiffre3.Text = chiffre1d
                        axe3.chiffre4.Text = chiffre3g
                    End If
                    axe3.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the b number of the tile above (chiffre4b) with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    axe3.chiffre5.Text = chiffre4b
                    axe3.chiffre6.Text = chiffre1h
                    axe3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        axe3.chiffre5.Text = chiffre4b
                        axe3.chiffre6.Text = chiffre1h
                    Else
                        axe3.chiffre5.Text = chiffre1h
                        axe3.chiffre6.Text = chiffre4b
                    End If
                    axe3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        axe3.chiffre5.Text = chiffre4b
                        axe3.chiffre6.Text = chiffre1h
                    Else
                        axe3.chiffre5.Text = chiffre1h
                        axe3.chiffre6.Text = chiffre4b
                    End If

                    axe3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        axe3.chiffre5.Text = chiffre4b
                        axe3.chiffre6.Text = chiffre1h
                    Else
                        axe3.chiffre5.Text = chiffre1h
                        axe3.chiffre6.Text = chiffre4b
                    End If
                    axe3.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in its operands, and its resultat field is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then

                axe3.chiffre3.Text = "/"
                axe3.chiffre4.Text = "/"
                axe3.resultat2.Text = "/"
                axe3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                axe3.chiffre5.Text = "/"
                axe3.chiffre6.Text = "/"
                axe3.resultat3.Text = "/"
                axe3.resultat3.Enabled = False
            End If
            ' When only row 1 is active, the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                axe3.total.Text = "/"
                axe3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels get the prefix
            ' nombrechiffre & " x". For example, nombrechiffre = 3 makes m1 read "3 x". Rows shown
            ' as "/" keep their labels untouched.
            If chiffremultiple = 1 Then
                axe3.m1.Text = nombrechiffre & " x"
                axe3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    axe3.m3.Text = nombrechiffre & " x"
                    axe3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    axe3.m5.Text = nombrechiffre & " x"
                    axe3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 found no anchor. The tile is expected just left of a
        ' placed anchor, within 10 pixels of ctrl.Left - 30, and the anchor is checked on its g
        ' key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the anchor at Left 100, Top 200 and a drop at Left
                                ' 62, Top 208, the differences are 62 - 70 = -8 and 208 - 200 = 8.
                                ' Both are inside the window, so the tile snaps to 70, 200.
                                If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left - 30) <= 10 And triangle19_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_6.Top = ctrl.Top
                                        triangle19_6.Left = ctrl.Left - 30
                                        triangle19_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second neighbour for mode 2: a placed tile exactly 30 pixels to the left, checked on
            ' its d key with codes 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_6.Left - 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Third neighbour for mode 2 is found exactly as in mode 1: the tile 53 pixels above
            ' at the same Left, which feeds chiffre4b and trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle19_6.Top - 53 = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same occupancy check as in mode 1. It is reached only when mode 1 found nothing and
            ' mode 2's colour tests did not end the release.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then


                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 2 window: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim axe3 As New calculseul()
                axe3.Show()
                If operation = 1 Then

                    axe3.chiffre1.Text = chiffre2g
                    axe3.chiffre2.Text = chiffre1d

                    axe3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 1 against chiffre1d = 2 puts chiffre1d first, so the
                    ' row reads 2 - 1.
                    If chiffre2g > chiffre1d Then
                        axe3.chiffre1.Text = chiffre2g
                        axe3.chiffre2.Text = chiffre1d
                    Else
                        axe3.chiffre1.Text = chiffre1d
                        axe3.chiffre2.Text = chiffre2g
                    End If
                    axe3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        axe3.chiffre1.Text = chiffre2g
                        axe3.chiffre2.Text = chiffre1d
                    Else
                        axe3.chiffre1.Text = chiffre1d
                        axe3.chiffre2.Text = chiffre2g
                    End If

                    axe3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        axe3.chiffre1.Text = chiffre2g
                        axe3.chiffre2.Text = chiffre1d
                    Else
                        axe3.chiffre1.Text = chiffre1d
                        axe3.chiffre2.Text = chiffre2g
                    End If
                    axe3.signe1.Text = ":"
                End If

                ' Row 2 pairs a d number with chiffre1g, the same pairing that row 1 of mode 1
                ' uses.
                If trd2 = 1 Then
                    If operation = 1 Then

                        axe3.chiffre3.Text = chiffre3d
                        axe3.chiffre4.Text = chiffre1g
                        axe3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If
                        axe3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If

                        axe3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If
                        axe3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built exactly as in mode 1, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then

                        axe3.chiffre5.Text = chiffre4b
                        axe3.chiffre6.Text = chiffre1h
                        axe3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            axe3.chiffre5.Text = chiffre4b
                            axe3.chiffre6.Text = chiffre1h
                        Else
                            axe3.chiffre5.Text = chiffre1h
                            axe3.chiffre6.Text = chiffre4b
                        End If
                        axe3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            axe3.chiffre5.Text = chiffre4b
                            axe3.chiffre6.Text = chiffre1h
                        Else
                            axe3.chiffre5.Text = chiffre1h
                            axe3.chiffre6.Text = chiffre4b
                        End If

                        axe3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            axe3.chiffre5.Text = chiffre4b
                            axe3.chiffre6.Text = chiffre1h
                        Else
                            axe3.chiffre5.Text = chiffre1h
                            axe3.chiffre6.Text = chiffre4b
                        End If
                        axe3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and disabled as in mode 1, based on trd2
                ' and trh2.
                If trd2 = 0 Then

                    axe3.chiffre3.Text = "/"
                    axe3.chiffre4.Text = "/"
                    axe3.resultat2.Text = "/"
                    axe3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    axe3.chiffre5.Text = "/"
                    axe3.chiffre6.Text = "/"
                    axe3.resultat3.Text = "/"
                    axe3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    axe3.total.Text = "/"
                    axe3.total.Enabled = False
                End If
                ' The multiplier prefixes follow the mode 1 rule, with trd2 and trh2 deciding rows
                ' 2 and 3.
                If chiffremultiple = 1 Then
                    axe3.m1.Text = nombrechiffre & " x"
                    axe3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        axe3.m3.Text = nombrechiffre & " x"
                        axe3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        axe3.m5.Text = nombrechiffre & " x"
                        axe3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 runs only when neither side anchor was found. The anchor sits above, and the tile
        ' must land within 10 pixels of the slot 53 pixels below it, at the anchor's Left. The
        ' anchor is checked on its b key with codes 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: with the anchor at Left 100, Top 200 and a drop at Left
                                ' 95, Top 257, the differences are 257 - 200 - 53 = 4 and 95 - 100
                                ' = -5. Both are inside the window, so the tile snaps to 100, 253.
                                If triangle19_6.Top - ctrl.Top - 53 <= 10 And triangle19_6.Top - ctrl.Top - 53 >= -10 And triangle19_6.Left - ctrl.Left <= 10 And triangle19_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_6.Top = ctrl.Top + 53
                                        triangle19_6.Left = ctrl.Left
                                        triangle19_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle19_6.Top = triangle19_1.Top
                                        triangle19_6.Left = triangle19_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second neighbour for mode 3: exactly 30 pixels to the left at the snapped Top,
            ' checked on its d key with codes 2 or 4, and stored in chiffre3d as in mode 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The snap set Top to ctrl.Top + 53, so a side neighbour must
                                    ' share that exact Top to be found.
                                    If triangle19_6.Left - 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Mode 3's third neighbour is not the tile above, which is the anchor here. It is the
            ' tile exactly 30 pixels to the right, checked on its g key with codes 1 or 4, and
            ' stored in chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle19_6.Left + 30 = ctrl3.Left And triangle19_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle19_6.Top = triangle19_1.Top
                                            triangle19_6.Left = triangle19_1.Left
                                            triangle19_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check for mode 3. It is reached only when modes 1 and 2 both found no
            ' anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then


                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = triangle19_1.Top
                                    triangle19_6.Left = triangle19_1.Left
                                    triangle19_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mode 3 window: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim axe3 As New calculseul()
                axe3.Show()
                If operation = 1 Then

                    axe3.chiffre1.Text = chiffre2b
                    axe3.chiffre2.Text = chiffre1h
                    axe3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        axe3.chiffre1.Text = chiffre2b
                        axe3.chiffre2.Text = chiffre1h
                    Else
                        axe3.chiffre1.Text = chiffre1h
                        axe3.chiffre2.Text = chiffre2b
                    End If
                    axe3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        axe3.chiffre1.Text = chiffre2b
                        axe3.chiffre2.Text = chiffre1h
                    Else
                        axe3.chiffre1.Text = chiffre1h
                        axe3.chiffre2.Text = chiffre2b
                    End If

                    axe3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        axe3.chiffre1.Text = chiffre2b
                        axe3.chiffre2.Text = chiffre1h
                    Else
                        axe3.chiffre1.Text = chiffre1h
                        axe3.chiffre2.Text = chiffre2b
                    End If
                    axe3.signe1.Text = ":"
                End If

                ' Row 2 uses the same fields and rules as row 2 of mode 2.
                If trd3 = 1 Then
                    If operation = 1 Then

                        axe3.chiffre3.Text = chiffre3d
                        axe3.chiffre4.Text = chiffre1g
                        axe3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If
                        axe3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If

                        axe3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            axe3.chiffre3.Text = chiffre3d
                            axe3.chiffre4.Text = chiffre1g
                        Else
                            axe3.chiffre3.Text = chiffre1g
                            axe3.chiffre4.Text = chiffre3d
                        End If
                        axe3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs a g number with chiffre1d, the same pairing as row 2 of mode 1.
                If trh3 = 1 Then
                    If operation = 1 Then

                        axe3.chiffre5.Text = chiffre4g
                        axe3.chiffre6.Text = chiffre1d
                        axe3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            axe3.chiffre5.Text = chiffre4g
                            axe3.chiffre6.Text = chiffre1d
                        Else
                            axe3.chiffre5.Text = chiffre1d
                            axe3.chiffre6.Text = chiffre4g
                        End If
                        axe3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            axe3.chiffre5.Text = chiffre4g
                            axe3.chiffre6.Text = chiffre1d
                        Else
                            axe3.chiffre5.Text = chiffre1d
                            axe3.chiffre6.Text = chiffre4g
                        End If

                        axe3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            axe3.chiffre5.Text = chiffre4g
                            axe3.chiffre6.Text = chiffre1d
                        Else
                            axe3.chiffre5.Text = chiffre1d
                            axe3.chiffre6.Text = chiffre4g
                        End If
                        axe3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked and disabled from trd3 and trh3, as in the other
                ' modes.
                If trd3 = 0 Then

                    axe3.chiffre3.Text = "/"
                    axe3.chiffre4.Text = "/"
                    axe3.resultat2.Text = "/"
                    axe3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    axe3.chiffre5.Text = "/"
                    axe3.chiffre6.Text = "/"
                    axe3.resultat3.Text = "/"
                    axe3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    axe3.total.Text = "/"
                    axe3.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule, with trd3 and trh3 deciding rows 2
                ' and 3.
                If chiffremultiple = 1 Then
                    axe3.m1.Text = nombrechiffre & " x"
                    axe3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        axe3.m3.Text = nombrechiffre & " x"
                        axe3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        axe3.m5.Text = nombrechiffre & " x"
                        axe3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode found an anchor, so the tile goes back to triangle19_1's position. Enabled is
        ' not touched because no snap disabled the tile during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_6.Top = triangle19_1.Top
            triangle19_6.Left = triangle19_1.Left


        End If
        ' At most one trgN flag can be 1, since each mode runs only after the earlier ones failed.
        ' A successful release therefore adds exactly one to compteurtriangle, and compteur
        ' displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
