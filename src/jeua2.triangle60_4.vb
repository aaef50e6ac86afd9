Partial Public Class jeua2
    Inherits Form

    Private Sub triangle60_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_4.MouseUpEvent
        ' Button 2 shows triangle60_5 in place of this tile. The placement checks below do not run
        ' after a right release.
        If e.button = 2 Then
            triangle60_4.Visible = False
            triangle60_5.Visible = True
            ' BringToFront makes triangle60_5 draw above any overlapping controls in the same
            ' container.
            triangle60_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any button other than 1 or 2
        ' reaches the placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine match flags are reset on each release so that a previous drop's matches cannot
        ' carry into this one; the digit names the phase, and the g, d and h prefixes mark the
        ' first, second and third row of that phase's window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own three numbers, and each is paired with the number of the side
        ' it touches: chiffre1g with a 'd' key, chiffre1d with a 'g' key, and chiffre1h with a 'b'
        ' key.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 5


        ' First phase: look for a fixed tile whose slot 30 px to its right, on the same Top, lies
        ' within 10 px of where triangle60_4 was dropped. Only odd-suffix names from triangle1_1
        ' to triangle61_5 are examined (b = 1, 3, 5).
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds a name such as "triangle12_3"; the inner For Each then looks for the
                ' control with that exact name, so each name costs a full pass over
                ' Panel1.Controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed tiles (Enabled = False) count as anchors. The tile's Top must
                        ' also be more than one tile height (triangle1_1.Height) above socle1's
                        ' Top; a lower drop never snaps in this phase.
                        If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 characters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d"; a length of 12 covers any suffix.
                            ' couleur1 is set before couleur_triangle is called, and couleur is
                            ' read right after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Both the vertical offset and the horizontal offset from ctrl.Left +
                            ' 30 must lie in −10..10. Example: an anchor at Left 100, Top 200 and
                            ' a drop at Left 137, Top 195 give offsets 7 and −5, so the tile
                            ' snaps; at Left 141 the offset is 11 and the anchor is ignored.
                            If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left + 30) <= 10 And triangle60_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only couleur values 3 and 4 are accepted; any other
                                ' value from an anchor in range rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage receives the same key that was built for the
                                    ' colour lookup, and its chiffred result is kept as the number
                                    ' that faces chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact grid slot lets the later neighbour
                                    ' checks use plain equality instead of a tolerance. Disabling
                                    ' the tile marks it as fixed in the same way that anchors are
                                    ' recognised.
                                    triangle60_4.Top = ctrl.Top
                                    triangle60_4.Left = ctrl.Left + 30
                                    triangle60_4.Enabled = False
                                    ' The scan does not stop after a snap, so any later anchor is
                                    ' compared against the snapped position and can snap or reject
                                    ' again.
                                    trg1 = 1
                                Else
                                    ' Rejected: the tile goes back to triangle60_1's position.
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next

            Next


        Next
        ' Second check of phase 1, run only after a snap: a fixed odd-suffix tile exactly 30 px to
        ' the right, on the same Top, must carry a 'g' colour from 1 to 4. A match fills the
        ' second row of the window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because triangle60_4 has just been aligned
                                ' to the grid; a tile at a 31 px offset does not count as a
                                ' neighbour.
                                If triangle60_4.Left + 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first-phase rejection, this path also
                                        ' re-enables the tile, which undoes the Enabled = False
                                        ' set by the snap.
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next
        End If
        ' Third check of phase 1: a fixed tile exactly 53 px above, at the same Left, must have a
        ' 'b' colour of 2 or 4. A match fills the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The upper neighbour is looked up by its 'b' key; for example,
                                ' "triangle7_1" gives "coul7_1b".
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: with the tile snapped to Top 253 and Left 130, only a
                                ' fixed tile at Top 200 and Left 130 passes this test.
                                If triangle60_4.Top - 53 = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next
        End If
        ' Overlap guard, run whether or not phase 1 snapped: if a fixed even-suffix tile
        ' (triangleN_2, _4 or _6) has exactly the same Top and Left, the drop is undone. Leaving
        ' here also skips the calculation window and the counter.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle60_4 has an even suffix and may just have been disabled by
                            ' the snap, so it is excluded by name to keep it from matching itself.
                            If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                triangle60_4.Enabled = True
                                triangle60_4.Top = triangle60_1.Top
                                triangle60_4.Left = triangle60_1.Left
                                triangle60_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next


        Next
        ' Phase 1 succeeded, so one calculseul window is filled row by row. Row 1 is always
        ' written here because it comes from the snap itself.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful drop; it is shown first and
            ' its fields are written afterwards.
            Dim calc1 As New calculseul

            calc1.Show()

            ' operation selects the sign: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives ':'.
            ' Any other value leaves row 1's numbers and sign unwritten.
            If operation = 1 Then
                calc1.chiffre1.Text = chiffre2d
                calc1.chiffre2.Text = chiffre1g
                calc1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction and division put the larger value first. With chiffre1g = 7,
                ' chiffre2d = 9 shows "9 - 7" and chiffre2d = 3 shows "7 - 3"; equal values take
                ' the Else branch, which looks the same.
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. This leaves the order of the factors to chance;
                ' Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc1.chiffre1.Text = chiffre2d
                    calc1.chiffre2.Text = chiffre1g
                Else
                    calc1.chiffre1.Text = chiffre1g
                    calc1.chiffre2.Text = chiffre2d
                End If
                calc1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's 'g' number, chiffre3g, with chiffre1d under the
            ' same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' Addition keeps the neighbour's number first, as in row 1.
                    calc1.chiffre3.Text = chiffre3g
                    calc1.chiffre4.Text = chiffre1d
                    calc1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so rows 1 and 2 of one window may be
                    ' ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc1.chiffre3.Text = chiffre3g
                        calc1.chiffre4.Text = chiffre1d
                    Else
                        calc1.chiffre3.Text = chiffre1d
                        calc1.chiffre4.Text = chiffre3g
                    End If
                    calc1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's 'b' number, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc1.chiffre5.Text = chiffre4b

                    calc1.chiffre6.Text = chiffre1h
                    calc1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc1.chiffre5.Text = chiffre4b
                        calc1.chiffre6.Text = chiffre1h
                    Else
                        calc1.chiffre5.Text = chiffre1h
                        calc1.chiffre6.Text = chiffre4b
                    End If
                    calc1.signe3.Text = ":"
                End If

            End If
            ' Rows with no matching neighbour are blanked with "/" and their result fields are
            ' disabled.
            If trd1 = 0 Then
                calc1.chiffre3.Text = "/"
                calc1.chiffre4.Text = "/"
                calc1.resultat2.Text = "/"
                calc1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc1.chiffre5.Text = "/"
                calc1.chiffre6.Text = "/"
                calc1.resultat3.Text = "/"
                calc1.resultat3.Enabled = False
            End If

            ' When neither extra row is present, the total field is also blanked and disabled;
            ' with at least one extra row it is left as is.
            If trd1 = 0 And trh1 = 0 Then
                calc1.total.Text = "/"
                calc1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled number's m label gets the prefix
            ' nombrechiffre followed by " x" (nombrechiffre 3 gives "3 x"). Labels of blanked rows
            ' are not touched.
            If chiffremultiple = 1 Then

                calc1.m1.Text = nombrechiffre & " x"
                calc1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc1.m3.Text = nombrechiffre & " x"
                    calc1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc1.m5.Text = nombrechiffre & " x"
                    calc1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If


        ' Second phase, tried only if phase 1 found no anchor: the tile may sit in the slot 30 px
        ' to the left of a fixed tile. The tolerance and the socle1 rule are the same, but the
        ' anchor's 'g' colour is checked and values from 1 to 4 are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: for an anchor at Left 100, Top 200, the slot is at Left
                                ' 70. A drop at Left 62, Top 208 (offsets −8 and 8) snaps; a drop
                                ' at Left 58 (offset −12) does not.
                                If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left - 30) <= 10 And triangle60_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's 'g' number faces this tile's chiffre1d in
                                        ' row 1.
                                        chiffre2g = chiffreg
                                        triangle60_4.Top = ctrl.Top
                                        triangle60_4.Left = ctrl.Left - 30
                                        triangle60_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on a snap in this phase.
                                        gauche = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next


            Next
            ' Second check of phase 2: a fixed tile exactly 30 px to the left with a 'd' colour of
            ' 3 or 4 supplies chiffre3d, which faces chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_4.Left - 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If
            ' The third check of phase 2 is the same upward test as in phase 1: Top − 53, same
            ' Left, 'b' colour 2 or 4, with the number kept in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If triangle60_4.Top - 53 = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If
            ' Same overlap guard as in phase 1, reached here only when phase 1 did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                    triangle60_4.Enabled = True
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next


            Next
            ' Phase 2 window with its own pairings: row 1 is chiffre2g with chiffre1d, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calc2 As New calculseul
                calc2.Show()

                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first, as in phase 1. With chiffre1d = 2, chiffre2g = 4 gives
                    ' "4 - 2" and chiffre2g = 1 gives "2 - 1".
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' chiffre3d here comes from the left-hand neighbour found by this phase's
                        ' second check.
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is written only when trh2 is 1; otherwise the blanking below fills it with
                ' "/".
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b

                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If

                End If
                ' Blanking and the total rule mirror phase 1 but read the phase-2 flags trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' The prefix labels follow the phase-2 flags, so m3/m4 and m5/m6 are written only
                ' for rows that were filled.
                If chiffremultiple = 1 Then

                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third phase, tried only when neither side slot matched: the tile may hang 53 px below a
        ' fixed tile, and the anchor's 'b' colour must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: for an anchor at Top 200, Left 100, the target Top is
                                ' 253. A drop at Top 260, Left 95 (offsets 7 and −5) snaps; a drop
                                ' at Top 265 (offset 12) does not.
                                If triangle60_4.Top - ctrl.Top - 53 <= 10 And triangle60_4.Top - ctrl.Top - 53 >= -10 And triangle60_4.Left - ctrl.Left <= 10 And triangle60_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Unlike the side placements, the offset of 53 is added to
                                        ' the anchor's Top, so the tile ends up directly beneath
                                        ' it.
                                        triangle60_4.Top = ctrl.Top + 53
                                        triangle60_4.Left = ctrl.Left
                                        triangle60_4.Enabled = False
                                        ' trg3 alone marks this snap; the first-row number is
                                        ' chiffre2b, which faces chiffre1h.
                                        trg3 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next
            ' Second check of phase 3: look 30 px to the left for a 'd' colour of 3 or 4, storing
            ' chiffre3d for row 2 against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle60_4.Left - 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next

                    Next


                Next
            End If
            ' The third check of phase 3 differs from the other phases: it looks 30 px to the
            ' right, not upward, for a 'g' colour from 1 to 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle60_4.Left + 30 = ctrl3.Left And triangle60_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g faces chiffre1d in row 3 of this phase's
                                            ' window.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If
            ' Same overlap guard again, reached only when neither side placement snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                    triangle60_4.Enabled = True
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next


            Next
            ' Phase 3 window: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calc3 As New calculseul
                calc3.Show()

                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first, as in the other phases; equal values look the same
                    ' either way.
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4g and chiffre1d here, matching the right-hand neighbour found
                ' by the third check of this phase.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g

                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If

                End If
                ' Blanking and disabling the total read only trd3 and trh3.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                ' The prefix labels follow the same pattern as in the other phases, driven by the
                ' phase-3 flags.
                If chiffremultiple = 1 Then

                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No phase snapped, so the tile returns to triangle60_1's position. Drops that were in
        ' range of an anchor but had a rejected colour already returned earlier and never reach
        ' this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_4.Top = triangle60_1.Top
            triangle60_4.Left = triangle60_1.Left
        End If

        ' Each successful placement is counted once, whichever phase snapped, and the new total is
        ' shown in compteur. Rejected or overlapping drops have already left the handler.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
