' Handles the release of triangle59_4 on Panel1. It tries to fix the piece against a piece already
' fixed on the board and, on success, opens a calculseul window holding one to three number pairs.
' Attempts run in a set order: right of a fixed odd-numbered triangle, then left of one, then
' below one. The first attempt that snaps sets trg1, trg2 or trg3 and skips the later attempts.
' After a snap, further neighbours are probed, and a code mismatch or an exact overlap with a
' fixed even-numbered triangle sends the piece back to triangle59_1's spot. couleur1 and chiffre
' are set before couleur_triangle and chiffrage run, and their outputs are read right after.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle59_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_4.MouseUpEvent
        ' The right button swaps this piece for triangle59_5. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then
            triangle59_4.Visible = False
            triangle59_5.Visible = True
            ' Bringing triangle59_5 to the front makes it draw above any control that overlaps it
            ' in the panel.
            triangle59_5.BringToFront()
            Exit Sub
        End If
        ' A left-button release ends the drag by clearing _mouseDown. Any other non-right button
        ' skips this but still runs all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each flag records one contact for this drop: trg1, trg2 and trg3 mean the piece snapped
        ' right of, left of or below a fixed triangle. The trd and trh flags mean a second and
        ' third contact found after that snap. Zeroing them first matters because later steps only
        ' ever set them to 1, and the window filling, the return to start and the counter all read
        ' them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three side numbers, fixed for triangle59_4. chiffre1g is
        ' paired with a neighbour's d number, chiffre1d with a neighbour's g number, and chiffre1h
        ' with a neighbour's b number when the question window is filled.
        chiffre1g = 3
        chiffre1d = 1
        chiffre1h = 9
        ' Step one scans the odd-numbered names triangle1_1 to triangle61_5 (suffixes 1, 3 and 5),
        ' which gives 61 × 3 = 183 names. A name with no matching control in Panel1 is simply
        ' never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked in full for every generated name, so each scan
                ' compares all 183 names against every control in the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as fixed pieces, because this handler marks
                        ' a piece as fixed by disabling it. The test also applies only while the
                        ' dropped piece sits higher than socle1's top by more than one triangle1_1
                        ' height.
                        If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The length of 12 only has to reach the
                            ' end of the name. The d suffix names the side that is compared here
                            ' against this piece's g number.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read after this call, so the call must follow the
                            ' assignment to couleur1. It is recomputed for every disabled
                            ' candidate, even one too far away to snap.
                            couleur_triangle()

                            ' Snap window: both offsets must lie within ±10 of the slot 30 pixels
                            ' to the right of the candidate, at the same Top. Example: a candidate
                            ' at Left 200, Top 100 and a piece dropped at Left 236, Top 105 give
                            ' 236 - 230 = 6 and 105 - 100 = 5, so the piece snaps to Left 230, Top
                            ' 100.
                            If triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10 And triangle59_4.Left - (ctrl.Left + 30) <= 10 And triangle59_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 3 and 4 accept a join on this side. Any other code
                                ' returns the piece to triangle59_1's position and ends the drop,
                                ' with nothing counted and no window shown.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and the result for this side is
                                    ' then taken from chiffred, so the assignment, the call and
                                    ' the copy must stay in this order.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle59_4.Top = ctrl.Top
                                    triangle59_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed in the same way the scans
                                    ' here recognise fixed pieces. The failure branches after a
                                    ' snap therefore set Enabled back to True before returning the
                                    ' piece.
                                    triangle59_4.Enabled = False

                                    ' The loops keep scanning after a snap, and any later
                                    ' candidate is tested against the piece's new, exact position.
                                    trg1 = 1
                                Else
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Second contact for a right-side snap: a fixed triangle exactly 30 pixels further right
        ' at the same Top touches the piece's other side. Exact equality is enough here because
        ' the snap has just aligned the piece to a fixed triangle.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' For triangle14_1 this builds coul14_1g, so the neighbour's g
                                ' code is compared against this piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle59_4.Left + 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 all accept this join, which is wider than the
                                    ' 3-or-4 rule used for d sides.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is shown later in the window's second row,
                                        ' against chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        ' The snap above disabled the piece, so it is re-enabled
                                        ' before going back. Without this it would be left
                                        ' disabled at triangle59_1's position, where the scans
                                        ' would treat it as fixed.
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next

        End If
        ' Third contact: a fixed triangle whose Top is exactly 53 less, at the same Left, sits
        ' directly above the piece. Its b code must be 2 or 4, and its number goes to the third
        ' row against chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: the piece fixed at Top 153, Left 230 matches a triangle
                                ' at Top 100, Left 230.
                                If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        triangle59_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next

        End If
        ' This overlap guard runs whether or not a snap happened. If a fixed even-numbered
        ' triangle (suffix 2, 4 or 6) already occupies exactly this Top and Left, the drop is
        ' undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle59_4 itself. After a snap the piece
                            ' is disabled and has an even suffix, so without this test it would
                            ' always match its own position.
                            If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                triangle59_4.Enabled = True
                                triangle59_4.Top = triangle59_1.Top
                                triangle59_4.Left = triangle59_1.Left

                                triangle59_4.Enabled = True

                                ' Leaving here also skips the question window and the counter
                                ' update at the end of the handler.
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Only a right-side snap that passed every check reaches this point.
        If trg1 = 1 Then

            ' The local variable shares the type's name. A fresh window is created on every
            ' successful drop and is shown before its labels are filled.
            Dim calculseul As New calculseul

            calculseul.Show()
            ' operation sets the sign for every row: 1 is +, 2 is -, 3 is x and 4 is :. Any other
            ' value leaves that row's number and sign labels untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first by the > test, and on a tie the piece's own number
                ' goes first. Example: chiffre2d = 7 with chiffre1g = 3 shows 7 - 3, while
                ' chiffre2d = 2 shows 3 - 2.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd from the system timer. Rnd() lies in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2, and it only decides which factor is written first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division follows the same larger-first rule as subtraction, so the bigger number
                ' is always placed as the dividend.
                If chiffre2d > chiffre1g Then

                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else

                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d

                End If
                calculseul.signe1.Text = ":"

            End If
            ' Row 2 exists only when a right neighbour was found. It pairs that neighbour's g
            ' number with the piece's d number, using the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie, chiffre1d is written first.
                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else

                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g

                    End If
                    calculseul.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the upper neighbour's b number with the piece's h number, with the same
            ' ordering and sign rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else

                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b

                    End If
                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else

                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b

                    End If
                    calculseul.signe3.Text = ":"

                End If
            End If

            ' Any row with no contact is filled with "/" and its answer box is disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, so a single-contact
            ' drop offers just the row 1 answer. With two or three contacts the total stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand label gets nombrechiffre and " x"
            ' before it, but only for rows that were filled. m1 and m2 belong to row 1, which
            ' always exists here.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Step two runs only if no right-side snap happened. Its slot lies 30 pixels to the left
        ' of a fixed odd-numbered triangle, within ±10 each way, and that triangle's g code must
        ' be 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 200, Top 100 and the piece at Left
                                ' 163, Top 96 give 163 - 170 = -7 and 96 - 100 = -4, both within
                                ' range, so the piece snaps to Left 170, Top 100.
                                If triangle59_4.Top - ctrl.Top <= 10 And triangle59_4.Top - ctrl.Top >= -10 And triangle59_4.Left - (ctrl.Left - 30) <= 10 And triangle59_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_4.Top = ctrl.Top
                                        triangle59_4.Left = ctrl.Left - 30
                                        triangle59_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        ' No snap has happened in this call yet, so the piece is
                                        ' returned without touching Enabled.
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' With the piece now left of a fixed triangle, a second fixed triangle exactly 30
            ' pixels further left at the same Top touches its g side. That neighbour's d code must
            ' be 3 or 4, and its number goes to row 2 against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle59_4.Left - 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            ' Re-enabling undoes the disable done by the snap, for
                                            ' the same reason as in the right-side path.
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If
            ' This upper-contact check is the same as in the right-side case: Top exactly 53 less,
            ' same Left, and b code 2 or 4. The number is stored in chiffre4b for row 3.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle59_4.Top - 53 = ctrl3.Top And triangle59_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If
            ' This is the same overlap guard as after step one. It also runs when step two did not
            ' snap, in which case it compares the piece at its dropped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Row 1 for a left-side snap pairs the fixed triangle's g number, chiffre2g, with the
            ' piece's d number, chiffre1d.
            If trg2 = 1 Then

                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie, chiffre1d goes first. Example: chiffre2g = 4 with chiffre1d = 1
                    ' shows 4 - 1.
                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else

                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = ":"

                End If
                ' Row 2 here pairs the far-left neighbour's d number, chiffre3d, with the piece's
                ' g number, chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = ":"

                    End If

                End If
                ' Row 3 pairs the upper neighbour's b number with chiffre1h, the same as in the
                ' right-side path.
                If trh2 = 1 Then


                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else

                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b

                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else

                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b

                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If

                ' Rows with no contact get "/" and a disabled answer box, and the total is closed
                ' only if rows 2 and 3 are both missing.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiple prefix is added only to the labels of rows that hold numbers.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' Step three runs only when neither horizontal snap happened. Its slot lies 53 pixels
        ' below a fixed odd-numbered triangle at the same Left, within ±10 each way, and that
        ' triangle's b code must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a candidate at Top 100, Left 200 and the piece at Top
                                ' 160, Left 205 give 160 - 100 - 53 = 7 and 205 - 200 = 5, so the
                                ' piece snaps to Top 153, Left 200.
                                If triangle59_4.Top - ctrl.Top - 53 <= 10 And triangle59_4.Top - ctrl.Top - 53 >= -10 And triangle59_4.Left - ctrl.Left <= 10 And triangle59_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle59_4.Top = ctrl.Top + 53
                                        triangle59_4.Left = ctrl.Left
                                        triangle59_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_4.Top = triangle59_1.Top
                                        triangle59_4.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Below a fixed triangle, further contacts come from the sides. A fixed triangle
            ' exactly 30 pixels to the left with d code 3 or 4 feeds row 2 through chiffre3d
            ' against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle59_4.Left - 30 = ctrl2.Left And triangle59_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next

            End If
            ' A fixed triangle exactly 30 pixels to the right with g code 1 to 4 feeds row 3
            ' through chiffre4g against chiffre1d. On this path there is no check for a triangle
            ' above.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle59_4.Left + 30 = ctrl3.Left And triangle59_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle59_4.Top = triangle59_1.Top
                                            triangle59_4.Left = triangle59_1.Left
                                            triangle59_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' This is the same overlap guard again, with the piece's own name excluded.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle59_4.Top = ctrl4.Top And triangle59_4.Left = ctrl4.Left And ctrl4.Name <> "triangle59_4" Then
                                    triangle59_4.Enabled = True
                                    triangle59_4.Top = triangle59_1.Top
                                    triangle59_4.Left = triangle59_1.Left
                                    triangle59_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Row 1 here pairs the upper triangle's b number, chiffre2b, with the piece's h
            ' number, chiffre1h.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie, chiffre1h is written first. Example: chiffre2b = 12 with chiffre1h
                    ' = 9 shows 12 - 9.
                    If chiffre2b > chiffre1h Then

                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else

                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b

                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then

                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else

                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b

                    End If
                    calculseul.signe1.Text = ":"

                End If
                ' Row 2 uses the left neighbour's d number against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else

                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d

                        End If
                        calculseul.signe2.Text = ":"

                    End If

                End If
                ' Unlike the horizontal snaps, row 3 here holds a side contact: chiffre4g against
                ' the piece's d number, chiffre1d.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else

                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g

                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then

                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else

                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g

                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are blanked with "/" and disabled under the same rules as the other
                ' two paths.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The multiple prefix follows the rows actually filled on this path.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' With no snap at any step, the piece goes back to triangle59_1's position. No path in
        ' this call disabled it, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_4.Top = triangle59_1.Top
            triangle59_4.Left = triangle59_1.Left
        End If
        ' Every failure path exits before this point, so a set flag here means a snap that passed
        ' every check. compteurtriangle then grows by one, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If



    End Sub

End Class
