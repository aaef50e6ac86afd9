' Handles mouse release on the triangle tile triangle41_4 of the jeua2 form. A right click swaps
' it for triangle41_5. A left release tries to snap it against a tile already placed in Panel1,
' meaning a disabled control named triangle<n>_1, _3 or _5. Three placements are tried in turn:
' the anchor to the tile's left, then to its right, then 53 px above it; each later one runs only
' when no earlier one found an anchor. Each placement sets the form-level strings couleur1 or
' chiffre and then calls couleur_triangle or chiffrage, which answer through couleur and chiffreg,
' chiffred or chiffreb. When the tile sticks, a calculseul form shows one operation per touching
' pair of side numbers and the placed-tile counter goes up; on a refused color or an overlap the
' tile returns to triangle41_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after each release over triangle41_4. The tile's own left, right and top numbers are
    ''' paired with the facing numbers of neighbours that are already placed. Every refusal ends
    ''' with Exit Sub, so the calculseul form and the counter update happen only when all checks of
    ''' the attempt that found an anchor pass.
    ''' </summary>
    Private Sub triangle41_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_4.MouseUpEvent
        ' Button 2 is the right button: this tile is hidden and triangle41_5 is shown on top in
        ' its place. The placement code below does not run afterwards.
        If e.button = 2 Then
            triangle41_4.Visible = False
            triangle41_5.Visible = True
            triangle41_5.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears the drag flag. Any button other than 1 or 2 still goes
        ' through the placement code below without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are form-level and shared across releases, so they must be zeroed each time.
        ' The digit picks the attempt (1 anchor on the left, 2 anchor on the right, 3 anchor
        ' above). g means the anchor was accepted, d a neighbour to the right or left was read,
        ' and h the third neighbour was read.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers carried by this tile. chiffre1g faces the tile 30 px to its left,
        ' chiffre1d the tile 30 px to its right, and chiffre1h the tile 53 px above it, as the
        ' pairings in the three attempts below show.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1h = 1
        ' First attempt: the anchor is on the left. Each of the 183 candidate names (1 to 61,
        ' suffix 1, 3 or 5) is matched by scanning every control in Panel1, so a missing name is
        ' simply skipped. The loops do not stop at a match, so a later matching anchor can
        ' overwrite what an earlier one set.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The anchor is only looked
                        ' for while the tile's top is higher than the socle top by at least one
                        ' tile height (triangle1_1.Height), so a drop down at socle level never
                        ' snaps here.
                        If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 skips the eight letters of "triangle". For
                            ' example "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d", the key for the anchor side that faces this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle works from couleur1 and is followed by reads of
                            ' couleur, so couleur1 has to be set just before each call.
                            couleur_triangle()

                            ' Tolerance of 10 px on each axis around the spot right of the anchor.
                            ' Example: anchor Left 100 and Top 200, tile dropped at Left 137 and
                            ' Top 195. Then 137 - 130 = 7 and 195 - 200 = -5, both inside [-10,
                            ' 10], so it matches.
                            If (((triangle41_4.Top - ctrl.Top) <= 10) And ((triangle41_4.Top - ctrl.Top) >= -10) And (triangle41_4.Left - (ctrl.Left + 30) <= 10) And (triangle41_4.Left - (ctrl.Left + 30) >= -10)) Then

                                ' Only colors 2 and 4 are accepted on the anchor side read here.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre and leaves the number in
                                    ' chiffred, which is copied at once because the next chiffrage
                                    ' call can change it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact spot. The neighbour checks below rely on
                                    ' exact equality with these coordinates.
                                    triangle41_4.Top = ctrl.Top
                                    triangle41_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, so other tiles treat it
                                    ' as an anchor. It also lets the overlap scan below see it,
                                    ' which is why that scan excludes its own name.
                                    triangle41_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Colour refused: the tile goes back to triangle41_1's
                                    ' position. Exit Sub skips the counter and the result form.
                                    ' Enabled is still True here because it is only cleared after
                                    ' an accepted color.
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Runs only after a snap. It looks for a placed tile exactly 30 px to the right at the
        ' same height, whose side faces chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The "g" side of the right-hand neighbour faces this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact equality, not a tolerance. The tile has just been snapped,
                                ' and placed tiles sit on the same 30 px by 53 px steps.
                                If triangle41_4.Left + 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then

                                    ' Any color from 1 to 4 is accepted on this side. Every other
                                    ' value sends the tile back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        'chiffregauche
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Refusal after a snap must undo the snap fully: the tile
                                        ' was disabled on placement, so it is re-enabled here or
                                        ' it would stay as a phantom anchor at triangle41_1's
                                        ' position.
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed tile exactly 53 px above, whose "b" side meets this tile's top
        ' number chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then

                                    ' Only colors 1 and 4 are accepted on the "b" side, here and
                                    ' in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' chiffre4b is shared with attempt 2, but only one attempt
                                        ' reaches this point per release.
                                        trh1 = 1

                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check on even-suffix tiles (2, 4, 6). It runs even when no anchor was found, and
        ' it can send the tile back before attempts 2 and 3 are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle41_4 has an even suffix and is disabled once snapped, so
                            ' without the name test it would always collide with itself.
                            If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                ' Re-enabling puts back a tile that may have been disabled by a
                                ' snap above. Exit Sub then skips the counter.
                                triangle41_4.Enabled = True
                                triangle41_4.Top = triangle41_1.Top
                                triangle41_4.Left = triangle41_1.Left
                                triangle41_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds one result form per successful drop. The first row always pairs the anchor side
        ' number with this tile's facing number.
        If trg1 = 1 Then

            Dim Resultat As New calculseul
            ' Show is called before the labels are filled. The values below are written into the
            ' form while it is already open.
            Resultat.Show()

            ' operation picks the operator: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the operand and sign labels of every row unset.
            If operation = 1 Then
                Resultat.chiffre1.Text = chiffre2d
                Resultat.chiffre2.Text = chiffre1g
                Resultat.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" and ":" the larger number goes first so the result is never negative and
                ' the quotient is at least 1. On a tie the else branch puts this tile's number
                ' first, for example 5 and 5 give "5 - 5".
                If chiffre2d > chiffre1g Then
                    Resultat.chiffre1.Text = chiffre2d
                    Resultat.chiffre2.Text = chiffre1g

                Else
                    Resultat.chiffre1.Text = chiffre1g
                    Resultat.chiffre2.Text = chiffre2d
                End If

                Resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd is in [0, 1), so 2 * Rnd + 1 is in [1, 3)
                ' and Int gives 1 or 2 with equal chance, for example Rnd 0.7 gives Int(2.4) = 2.
                ' That picks the order of the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Resultat.chiffre1.Text = chiffre2d
                    Resultat.chiffre2.Text = chiffre1g
                Else
                    Resultat.chiffre1.Text = chiffre1g
                    Resultat.chiffre2.Text = chiffre2d
                End If

                Resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Resultat.chiffre1.Text = chiffre2d
                    Resultat.chiffre2.Text = chiffre1g
                Else
                    Resultat.chiffre1.Text = chiffre1g
                    Resultat.chiffre2.Text = chiffre2d
                End If
                Resultat.signe1.Text = ":"

            End If


            ' Second row: the right-hand neighbour's "g" number against this tile's right number
            ' chiffre1d, with the same ordering rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    Resultat.chiffre3.Text = chiffre3g
                    Resultat.chiffre4.Text = chiffre1d
                    Resultat.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        Resultat.chiffre3.Text = chiffre3g
                        Resultat.chiffre4.Text = chiffre1d

                    Else
                        Resultat.chiffre3.Text = chiffre1d
                        Resultat.chiffre4.Text = chiffre3g

                    End If

                    Resultat.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Resultat.chiffre3.Text = chiffre3g
                        Resultat.chiffre4.Text = chiffre1d
                    Else
                        Resultat.chiffre3.Text = chiffre1d
                        Resultat.chiffre4.Text = chiffre3g
                    End If

                    Resultat.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Resultat.chiffre3.Text = chiffre3g
                        Resultat.chiffre4.Text = chiffre1d

                    Else
                        Resultat.chiffre3.Text = chiffre1d
                        Resultat.chiffre4.Text = chiffre3g


                    End If
                    Resultat.signe2.Text = ":"
                End If
            End If

            ' Third row: the neighbour above, whose "b" number is paired with this tile's top
            ' number chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    Resultat.chiffre5.Text = chiffre4b
                    Resultat.chiffre6.Text = chiffre1h
                    Resultat.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        Resultat.chiffre5.Text = chiffre4b
                        Resultat.chiffre6.Text = chiffre1h

                    Else
                        Resultat.chiffre5.Text = chiffre1h
                        Resultat.chiffre6.Text = chiffre4b

                    End If

                    Resultat.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Resultat.chiffre5.Text = chiffre4b
                        Resultat.chiffre6.Text = chiffre1h
                    Else
                        Resultat.chiffre5.Text = chiffre1h
                        Resultat.chiffre6.Text = chiffre4b
                    End If

                    Resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Resultat.chiffre5.Text = chiffre4b
                        Resultat.chiffre6.Text = chiffre1h

                    Else
                        Resultat.chiffre5.Text = chiffre1h
                        Resultat.chiffre6.Text = chiffre4b

                    End If
                    Resultat.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and its answer box, and the box is
            ' disabled so nothing can be typed for it.
            If trd1 = 0 Then

                Resultat.chiffre3.Text = "/"
                Resultat.chiffre4.Text = "/"
                Resultat.resultat2.Text = "/"
                Resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                Resultat.chiffre5.Text = "/"
                Resultat.chiffre6.Text = "/"
                Resultat.resultat3.Text = "/"
                Resultat.resultat3.Enabled = False
            End If
            ' With only the first row used there is nothing to add up, so the total box is blanked
            ' and disabled too.
            If trd1 = 0 And trh1 = 0 Then

                Resultat.total.Text = "/"
                Resultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand gets the multiplier prefix
            ' nombrechiffre & " x". Rows marked "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                Resultat.m1.Text = nombrechiffre & " x"
                Resultat.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    Resultat.m3.Text = nombrechiffre & " x"
                    Resultat.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    Resultat.m5.Text = nombrechiffre & " x"
                    Resultat.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second attempt, only when the first found no anchor: the anchor is to the right, so the
        ' tile lands 30 px left of it and the anchor's "g" side meets chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Same 10 px tolerance, now around ctrl.Left - 30. Example: anchor
                                ' Left 160 and tile dropped at Left 125 gives 125 - 130 = -5, a
                                ' match that snaps to Left 130.
                                If (((triangle41_4.Top - ctrl.Top) <= 10) And ((triangle41_4.Top - ctrl.Top) >= -10) And (triangle41_4.Left - (ctrl.Left - 30) <= 10) And (triangle41_4.Left - (ctrl.Left - 30) >= -10)) Then

                                    ' All of colors 1 to 4 are accepted on a "g" side, as in the
                                    ' neighbour check of attempt 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_4.Top = ctrl.Top
                                        triangle41_4.Left = ctrl.Left - 30
                                        triangle41_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and nowhere in this handler is it
                                        ' cleared, so it stays 1 for later code of the form after
                                        ' any attempt-2 snap.
                                        gauche = 1

                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        ' Enabled was not changed yet in this attempt, so sending
                                        ' the tile back needs only the position.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 px to the left; its "d" side, colors 2 or 4 only,
            ' meets this tile's left number chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' Undo of the snap, including re-enabling, as in
                                            ' attempt 1.
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check 53 px above is the same as in attempt 1 and fills chiffre4b. It sets trh2
            ' instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap scan as after attempt 1. It runs even if attempt 2 found no anchor, and
            ' then acts on the tile's drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Result form for attempt 2. Row 1 is the anchor's "g" number with chiffre1d, row 2
            ' the left neighbour's "d" number with chiffre1g, and row 3 the tile above with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim Resultat As New calculseul
                Resultat.Show()

                If operation = 1 Then
                    Resultat.chiffre1.Text = chiffre2g
                    Resultat.chiffre2.Text = chiffre1d
                    Resultat.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger first, so equal values put this tile's number first, for example 1
                    ' against 1 gives "1 - 1".
                    If chiffre2g > chiffre1d Then
                        Resultat.chiffre1.Text = chiffre2g
                        Resultat.chiffre2.Text = chiffre1d

                    Else
                        Resultat.chiffre1.Text = chiffre1d
                        Resultat.chiffre2.Text = chiffre2g
                    End If

                    Resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Resultat.chiffre1.Text = chiffre2g
                        Resultat.chiffre2.Text = chiffre1d
                    Else
                        Resultat.chiffre1.Text = chiffre1d
                        Resultat.chiffre2.Text = chiffre2g
                    End If

                    Resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Resultat.chiffre1.Text = chiffre2g
                        Resultat.chiffre2.Text = chiffre1d

                    Else
                        Resultat.chiffre1.Text = chiffre1d
                        Resultat.chiffre2.Text = chiffre2g
                    End If

                    Resultat.signe1.Text = ":"

                End If


                ' Row 2 exists only if a left neighbour was read (trd2). Otherwise it is blanked
                ' further down.
                If trd2 = 1 Then

                    If operation = 1 Then
                        Resultat.chiffre3.Text = chiffre3d
                        Resultat.chiffre4.Text = chiffre1g
                        Resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g

                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g
                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g

                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        Resultat.chiffre5.Text = chiffre4b
                        Resultat.chiffre6.Text = chiffre1h
                        Resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            Resultat.chiffre5.Text = chiffre4b
                            Resultat.chiffre6.Text = chiffre1h

                        Else
                            Resultat.chiffre5.Text = chiffre1h
                            Resultat.chiffre6.Text = chiffre4b

                        End If

                        Resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Resultat.chiffre5.Text = chiffre4b
                            Resultat.chiffre6.Text = chiffre1h
                        Else
                            Resultat.chiffre5.Text = chiffre1h
                            Resultat.chiffre6.Text = chiffre4b
                        End If

                        Resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Resultat.chiffre5.Text = chiffre4b
                            Resultat.chiffre6.Text = chiffre1h

                        Else
                            Resultat.chiffre5.Text = chiffre1h
                            Resultat.chiffre6.Text = chiffre4b
                        End If

                        Resultat.signe3.Text = ":"

                    End If
                End If

                ' Blanking rules identical to attempt 1 but driven by the attempt-2 flags, so
                ' stale values from attempt 1 cannot leak in.
                If trd2 = 0 Then

                    Resultat.chiffre3.Text = "/"
                    Resultat.chiffre4.Text = "/"
                    Resultat.resultat2.Text = "/"
                    Resultat.resultat2.Enabled = False
                End If

                If trh2 = 0 Then

                    Resultat.chiffre5.Text = "/"
                    Resultat.chiffre6.Text = "/"
                    Resultat.resultat3.Text = "/"
                    Resultat.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    Resultat.total.Text = "/"
                    Resultat.total.Enabled = False
                End If

                ' The multiplier prefix is written only for rows that hold numbers.
                If chiffremultiple = 1 Then
                    Resultat.m1.Text = nombrechiffre & " x"
                    Resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Resultat.m3.Text = nombrechiffre & " x"
                        Resultat.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        Resultat.m5.Text = nombrechiffre & " x"
                        Resultat.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' Third attempt, only when neither side anchor was found: the anchor is 53 px above, so
        ' the tile hangs below it and the anchor's "b" side meets chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The tile's top minus 53 is compared with the anchor's top within
                                ' 10 px, and the Lefts within 10 px. Example: anchor Top 200 and
                                ' Left 100, tile at Top 258 and Left 95. Then 258 - 53 - 200 = 5
                                ' and 95 - 100 = -5, so it matches and snaps to Top 253, Left 100.
                                If (((triangle41_4.Top - 53) - ctrl.Top <= 10) And ((triangle41_4.Top - 53) - ctrl.Top >= -10) And (triangle41_4.Left - ctrl.Left <= 10) And (triangle41_4.Left - ctrl.Left >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snap to exactly one 53 px step below the anchor so the
                                        ' exact neighbour checks that follow can match.
                                        triangle41_4.Top = ctrl.Top + 53
                                        triangle41_4.Left = ctrl.Left
                                        triangle41_4.Enabled = False
                                        ' Unlike attempt 2, nothing like gauche is set here.
                                        trg3 = 1

                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        ' Still enabled at this point, so only the position is
                                        ' reset before leaving.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Left-hand neighbour exactly 30 px away. Its "d" side, colors 2 or 4, meets chiffre1g
            ' and fills chiffre3d, the same field attempt 2 uses.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right-hand neighbour exactly 30 px away. Its "g" side, any color from 1 to 4, meets
            ' chiffre1d and fills chiffre4g. In this attempt that pair takes the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle41_4.Left + 30 = ctrl3.Left And triangle41_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            'chiffregauche
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap scan again. A tile that snapped below the anchor but lands on an even-suffix
            ' tile is sent back and re-enabled, and it is not counted.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Result form for attempt 3. Row 1 is the anchor's "b" number with chiffre1h, row 2
            ' the left neighbour with chiffre1g, and row 3 the right neighbour with chiffre1d.
            If trg3 = 1 Then

                Dim Resultat As New calculseul
                Resultat.Show()

                If operation = 1 Then
                    Resultat.chiffre1.Text = chiffre2b
                    Resultat.chiffre2.Text = chiffre1h
                    Resultat.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger operand first for "-"; on a tie, chiffre1h is put first.
                    If chiffre2b > chiffre1h Then
                        Resultat.chiffre1.Text = chiffre2b
                        Resultat.chiffre2.Text = chiffre1h

                    Else
                        Resultat.chiffre1.Text = chiffre1h
                        Resultat.chiffre2.Text = chiffre2b
                    End If

                    Resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        Resultat.chiffre1.Text = chiffre2b
                        Resultat.chiffre2.Text = chiffre1h
                    Else
                        Resultat.chiffre1.Text = chiffre1h
                        Resultat.chiffre2.Text = chiffre2b
                    End If

                    Resultat.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Resultat.chiffre1.Text = chiffre2b
                        Resultat.chiffre2.Text = chiffre1h

                    Else
                        Resultat.chiffre1.Text = chiffre1h
                        Resultat.chiffre2.Text = chiffre2b
                    End If

                    Resultat.signe1.Text = ":"

                End If


                ' Row 2 follows the same order rules as rows 2 in the other attempts.
                If trd3 = 1 Then

                    If operation = 1 Then
                        Resultat.chiffre3.Text = chiffre3d
                        Resultat.chiffre4.Text = chiffre1g
                        Resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g

                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g
                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            Resultat.chiffre3.Text = chiffre3d
                            Resultat.chiffre4.Text = chiffre1g

                        Else
                            Resultat.chiffre3.Text = chiffre1g
                            Resultat.chiffre4.Text = chiffre3d
                        End If

                        Resultat.signe2.Text = ":"

                    End If
                End If

                ' Row 3 here uses chiffre4g and chiffre1d, not the values from above used by
                ' attempts 1 and 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        Resultat.chiffre5.Text = chiffre4g
                        Resultat.chiffre6.Text = chiffre1d
                        Resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            Resultat.chiffre5.Text = chiffre4g
                            Resultat.chiffre6.Text = chiffre1d

                        Else
                            Resultat.chiffre5.Text = chiffre1d
                            Resultat.chiffre6.Text = chiffre4g

                        End If

                        Resultat.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Resultat.chiffre5.Text = chiffre4g
                            Resultat.chiffre6.Text = chiffre1d
                        Else
                            Resultat.chiffre5.Text = chiffre1d
                            Resultat.chiffre6.Text = chiffre4g
                        End If

                        Resultat.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            Resultat.chiffre5.Text = chiffre4g
                            Resultat.chiffre6.Text = chiffre1d

                        Else
                            Resultat.chiffre5.Text = chiffre1d
                            Resultat.chiffre6.Text = chiffre4g

                        End If

                        Resultat.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked as in the other attempts, but with the attempt-3 flags.
                If trd3 = 0 Then

                    Resultat.chiffre3.Text = "/"
                    Resultat.chiffre4.Text = "/"
                    Resultat.resultat2.Text = "/"
                    Resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    Resultat.chiffre5.Text = "/"
                    Resultat.chiffre6.Text = "/"
                    Resultat.resultat3.Text = "/"
                    Resultat.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    Resultat.total.Text = "/"
                    Resultat.total.Enabled = False
                End If

                ' The multiplier prefix is written for row 1 and for each row that found a
                ' neighbour.
                If chiffremultiple = 1 Then
                    Resultat.m1.Text = nombrechiffre & " x"
                    Resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Resultat.m3.Text = nombrechiffre & " x"
                        Resultat.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        Resultat.m5.Text = nombrechiffre & " x"
                        Resultat.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If
        ' No anchor in any attempt: the tile goes back to triangle41_1's position. Its Enabled
        ' state is not changed because no snap happened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle41_4.Top = triangle41_1.Top
            triangle41_4.Left = triangle41_1.Left

        End If

        ' Reached only when no refusal or overlap ended the handler, so each successful drop
        ' raises the counter by exactly one. Example: compteurtriangle 7 becomes 8, and "8" is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle


        End If

    End Sub


End Class
