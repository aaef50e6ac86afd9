' Handles the release of the triangle1_6 piece on Panel1: it tries to snap the piece next to a
' placed odd-numbered piece, checks the colour of each edge the piece then touches, and opens a
' calculseul form with one calculation per matched edge. Three anchor cases are tried in order
' (right of a piece, left of one, below one), each only if the earlier ones found nothing. A
' colour mismatch or an occupied slot sends the piece back to triangle1_1's position and ends the
' handler. Colours and numbers come from setting couleur1 or chiffre, calling couleur_triangle or
' chiffrage, and reading couleur or chiffreg, chiffred, chiffreb.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Any button other than 2 goes on to the placement
    ''' checks, which use the Top and Left the drag left the piece at.
    ''' </summary>
    Private Sub triangle1_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_6.MouseUpEvent
        ' A right click hides this piece and shows triangle1_1 in front instead. The placement
        ' checks below do not run after the swap.
        If e.button = 2 Then
            triangle1_6.Visible = False
            triangle1_1.Visible = True
            triangle1_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, and it is cleared before any check, so a
        ' rejected drop also ends the drag.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are reset on each release so that nothing from a previous drop carries
        ' into this one. The trg flags record which anchor case succeeded, and the trd and trh
        ' flags record whether a second and a third edge matched as well.
        trg1 = 0 'si un triangle est mis à gauche
        trd1 = 0 'si un triangle est mis à droite
        trh1 = 0 'si un triangle est mis en haut

        trg2 = 0 'si un triangle est mis à gauche
        trd2 = 0 'si un triangle est mis à droite
        trh2 = 0 'si un triangle est mis en haut

        trg3 = 0 'si un triangle est mis à gauche
        trd3 = 0 'si un triangle est mis à droite
        trh3 = 0 'si un triangle est mis en haut

        ' These are the fixed numbers on this piece's own left (g), right (d) and top (h) edges.
        ' Each matched neighbour edge is paired with the edge of this piece that it touches, so a
        ' neighbour on the left meets chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 6

        ' Candidate names are built as triangle{a}_{b} for a from 1 to 61 and b in 1, 3 and 5,
        ' which gives 183 names. Only pieces with those odd endings can serve as anchors or edge
        ' neighbours.
        For a = 1 To 61 'les dizaines
            For b = 1 To 5 Step 2 'les unités

                triangle = "triangle" & a & "_" & b

                ' The scan does not stop at a match. Every one of the 183 names is compared with
                ' every control in Panel1 on each release, and a name with no control simply finds
                ' nothing.
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. Anchoring is
                        ' considered only while this piece's Top is above socle1.Top minus one
                        ' piece height, so a drop on or near the base never anchors.
                        If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". The final letter picks
                            ' the anchor's right edge (d), because this piece is about to sit on
                            ' its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 must be set
                            ' before couleur_triangle runs and the test must come after it.
                            couleur_triangle()
                            ' This is a window of plus or minus 10 px on both axes around the slot
                            ' 30 px right of the anchor, at the same Top. For example, with the
                            ' anchor at Left 100, Top 200 and the piece dropped at Left 135, Top
                            ' 195, the offsets are 135 − 130 = 5 and 195 − 200 = −5. Both are
                            ' inside the window, so the piece snaps to Left 130, Top 200.
                            If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left + 30) <= 10 And triangle1_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Value 4 is accepted by every edge test in this handler, next to
                                ' 3 for a d edge, 1 for a g edge and 2 for a b edge. Any other
                                ' value is a mismatch.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is fed the same coul name and reports through
                                    ' chiffred. The value is copied into chiffre2d at once because
                                    ' the later chiffrage calls write to the same output fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle1_6.Top = ctrl.Top
                                    triangle1_6.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed mark the scans
                                    ' look for. The exact-position tests in the next two passes
                                    ' rely on the coordinates snapped just above.
                                    triangle1_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to triangle1_1's position,
                                    ' and the handler ends before any form is opened or the
                                    ' counter changes.
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Now that the piece is snapped, this pass looks for a placed piece exactly 30 px to its
        ' right at the same Top. No tolerance is used because both positions are exact.
        If trg1 = 1 Then
            For c = 1 To 61 'les dizaines
                For d = 1 To 5 Step 2 'les unités

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The letter "g" picks that neighbour's left edge, which faces
                                ' this piece's right edge, chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a piece snapped at Left 130, Top 200 matches only a
                                ' neighbour at Left 160, Top 200.
                                If triangle1_6.Left + 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' In the third pass, a placed piece exactly 53 px higher at the same Left touches this
        ' piece's top edge. That neighbour's bottom edge (b) must be colour 2 or 4, and its number
        ' goes to chiffre4b to pair with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 'les dizaines
                For g = 1 To 5 Step 2 'les unités

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls


                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a piece at Top 200, Left 130 matches only a
                                ' neighbour at Top 147, Left 130.
                                If triangle1_6.Top - 53 = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        triangle1_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check covers the names ending in _2, _4 and _6. If another placed piece
        ' from that set sits at exactly this spot, the drop is undone. It runs whether or not an
        ' anchor was found. The name test excludes this piece, which may have just been disabled
        ' and would otherwise match its own position.
        For h = 1 To 61 'les dizaines
            For i = 2 To 6 Step 2 'les unités

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                ' The piece is re-enabled so it can be dragged again. The flags
                                ' may already be set, but the handler ends before the form or the
                                ' counter reads them.
                                triangle1_6.Enabled = True
                                triangle1_6.Top = triangle1_1.Top
                                triangle1_6.Left = triangle1_1.Left
                                triangle1_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is opened for each successful drop. It is shown first and its
        ' fields are filled afterwards. Row 1 is for the anchor edge, row 2 for the right-hand
        ' neighbour and row 3 for the upper neighbour.
        If trg1 = 1 Then
            Dim formcalculseul = New calculseul
            formcalculseul.Show()
            ' operation chooses the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves the operands and sign of row 1 as the form had them.
            If operation = 1 Then
                formcalculseul.chiffre1.Text = chiffre2d
                formcalculseul.chiffre2.Text = chiffre1g
                formcalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d = 2 and
                ' chiffre1g = 5 give "5 - 2". When the two are equal, the Else branch runs and
                ' produces the same text.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Int(2 * Rnd() + 1) yields 1 or 2, so the order of the multiplication operands is
                ' a coin toss. Randomize reseeds the generator before each toss.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    formcalculseul.chiffre1.Text = chiffre2d
                    formcalculseul.chiffre2.Text = chiffre1g
                Else
                    formcalculseul.chiffre1.Text = chiffre1g
                    formcalculseul.chiffre2.Text = chiffre2d
                End If
                formcalculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number, chiffre3g, with this piece's d number, 3.
            If trd1 = 1 Then

                If operation = 1 Then
                    formcalculseul.chiffre3.Text = chiffre3g
                    formcalculseul.chiffre4.Text = chiffre1d
                    formcalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If

                    formcalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If

                    formcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        formcalculseul.chiffre3.Text = chiffre3g
                        formcalculseul.chiffre4.Text = chiffre1d
                    Else
                        formcalculseul.chiffre3.Text = chiffre1d
                        formcalculseul.chiffre4.Text = chiffre3g
                    End If

                    formcalculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 likewise needs the upper neighbour, and it pairs chiffre4b with this piece's
            ' top number, 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    formcalculseul.chiffre5.Text = chiffre4b
                    formcalculseul.chiffre6.Text = chiffre1h
                    formcalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        formcalculseul.chiffre5.Text = chiffre4b
                        formcalculseul.chiffre6.Text = chiffre1h
                    Else
                        formcalculseul.chiffre5.Text = chiffre1h
                        formcalculseul.chiffre6.Text = chiffre4b
                    End If
                    formcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4b
                        formcalculseul.chiffre6.Text = chiffre1h
                    Else
                        formcalculseul.chiffre5.Text = chiffre1h
                        formcalculseul.chiffre6.Text = chiffre4b
                    End If
                    formcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        formcalculseul.chiffre5.Text = chiffre4b
                        formcalculseul.chiffre6.Text = chiffre1h
                    Else
                        formcalculseul.chiffre5.Text = chiffre1h
                        formcalculseul.chiffre6.Text = chiffre4b
                    End If
                    formcalculseul.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in its operand and result fields. Its
            ' result box is disabled, so it takes no input.
            If trd1 = 0 Then
                formcalculseul.chiffre3.Text = "/"
                formcalculseul.chiffre4.Text = "/"
                formcalculseul.resultat2.Text = "/"
                formcalculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                formcalculseul.chiffre5.Text = "/"
                formcalculseul.chiffre6.Text = "/"
                formcalculseul.resultat3.Text = "/"
                formcalculseul.resultat3.Enabled = False
            End If

            ' When only the anchor edge matched, the total field is also set to "/" and disabled,
            ' which leaves row 1 as the only calculation to answer.
            If trd1 = 0 And trh1 = 0 Then
                formcalculseul.total.Text = "/"
                formcalculseul.total.Enabled = False
            End If


            ' When chiffremultiple = 1, each operand of an active row gets a prefix in its m
            ' label. For example, nombrechiffre = 10 shows "10 x" before each number. The m labels
            ' of inactive rows are not written.
            If chiffremultiple = 1 Then
                formcalculseul.m1.Text = nombrechiffre & " x"
                formcalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    formcalculseul.m3.Text = nombrechiffre & " x"
                    formcalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    formcalculseul.m5.Text = nombrechiffre & " x"
                    formcalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If



        ' The second anchor case runs only when the first found no anchor. The piece snaps 30 px
        ' to the left of a placed piece, so that piece's left edge (g, colour 1 or 4) meets this
        ' piece's right edge, chiffre1d.
        If trg1 = 0 Then


            For a = 1 To 61 'les dizaines
                For b = 1 To 5 Step 2 'les unités

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same plus or minus 10 px, now centred on
                                ' ctrl.Left − 30. For example, with the anchor at Left 100 and the
                                ' piece at Left 62, the offset is 62 − 70 = −8, which is inside,
                                ' so the piece snaps to Left 70.
                                If triangle1_6.Top - ctrl.Top <= 10 And triangle1_6.Top - ctrl.Top >= -10 And triangle1_6.Left - (ctrl.Left - 30) <= 10 And triangle1_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_6.Top = ctrl.Top
                                        triangle1_6.Left = ctrl.Left - 30
                                        triangle1_6.Enabled = False
                                        trg2 = 1
                                        ' Only this anchor case sets gauche. The other two cases
                                        ' leave it unchanged.
                                        gauche = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the side neighbour is looked for exactly 30 px to the
            ' left. Its right edge (d) must be colour 3 or 4, and its number, chiffre3d, pairs
            ' with this piece's left number, 5.
            If trg2 = 1 Then
                For c = 1 To 61 'les dizaines
                    For d = 1 To 5 Step 2 'les unités

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_6.Left - 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This upper-neighbour pass is the same as in the first case and writes into the same
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 'les dizaines
                    For g = 1 To 5 Step 2 'les unités

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle1_6.Top - 53 = ctrl3.Top And triangle1_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This copy of the occupancy check tests the position the second case has just snapped
            ' to, which can differ from the one checked earlier.
            For h = 1 To 61 'les dizaines
                For i = 2 To 6 Step 2 'les unités

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this case row 1 pairs the anchor's g number, chiffre2g, with this piece's d
            ' number, 3. Row 2 pairs the left neighbour's chiffre3d with 5, and row 3 pairs
            ' chiffre4b with 6.
            If trg2 = 1 Then
                Dim formcalculseul = New calculseul
                formcalculseul.Show()
                If operation = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2g
                    formcalculseul.chiffre2.Text = chiffre1d
                    formcalculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The ordering rules are the same as in the first case: larger first for
                    ' operations 2 and 4, random order for 3.
                    If chiffre2g > chiffre1d Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g
                    End If
                    formcalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g
                    End If
                    formcalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        formcalculseul.chiffre1.Text = chiffre2g
                        formcalculseul.chiffre2.Text = chiffre1d
                    Else
                        formcalculseul.chiffre1.Text = chiffre1d
                        formcalculseul.chiffre2.Text = chiffre2g
                    End If
                    formcalculseul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3d
                        formcalculseul.chiffre4.Text = chiffre1g
                        formcalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4b
                        formcalculseul.chiffre6.Text = chiffre1h
                        formcalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            formcalculseul.chiffre5.Text = chiffre4b
                            formcalculseul.chiffre6.Text = chiffre1h
                        Else
                            formcalculseul.chiffre5.Text = chiffre1h
                            formcalculseul.chiffre6.Text = chiffre4b
                        End If
                        formcalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre5.Text = chiffre4b
                            formcalculseul.chiffre6.Text = chiffre1h
                        Else
                            formcalculseul.chiffre5.Text = chiffre1h
                            formcalculseul.chiffre6.Text = chiffre4b
                        End If
                        formcalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            formcalculseul.chiffre5.Text = chiffre4b
                            formcalculseul.chiffre6.Text = chiffre1h
                        Else
                            formcalculseul.chiffre5.Text = chiffre1h
                            formcalculseul.chiffre6.Text = chiffre4b
                        End If
                        formcalculseul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are marked with "/" as in the first case, here driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    formcalculseul.chiffre3.Text = "/"
                    formcalculseul.chiffre4.Text = "/"
                    formcalculseul.resultat2.Text = "/"
                    formcalculseul.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    formcalculseul.chiffre5.Text = "/"
                    formcalculseul.chiffre6.Text = "/"
                    formcalculseul.resultat3.Text = "/"
                    formcalculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    formcalculseul.total.Text = "/"
                    formcalculseul.total.Enabled = False
                End If

                ' The prefixes follow the first case's rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    formcalculseul.m1.Text = nombrechiffre & " x"
                    formcalculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        formcalculseul.m3.Text = nombrechiffre & " x"
                        formcalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        formcalculseul.m5.Text = nombrechiffre & " x"
                        formcalculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' The third anchor case runs only when neither side anchor matched. The piece snaps
        ' directly below a placed piece, 53 px lower at the same Left. That piece's bottom edge
        ' (b, colour 2 or 4) meets this piece's top number, 6.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 'les dizaines
                For b = 1 To 5 Step 2 'les unités

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance applies to the offset from the slot 53 px below
                                ' the anchor. For example, with the anchor at Top 100 and the
                                ' piece at Top 160, the offset is 160 − 100 − 53 = 7, which is
                                ' inside the window, so Top becomes 153.
                                If triangle1_6.Top - ctrl.Top - 53 <= 10 And triangle1_6.Top - ctrl.Top - 53 >= -10 And triangle1_6.Left - ctrl.Left <= 10 And triangle1_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_6.Top = ctrl.Top + 53
                                        triangle1_6.Left = ctrl.Left
                                        triangle1_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_6.Top = triangle1_1.Top
                                        triangle1_6.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this case both remaining edges are sides. The d pass finds a neighbour 30 px to
            ' the left (chiffre3d, flag trd3), and the g pass finds one 30 px to the right
            ' (chiffre4g, flag trh3). So here trh3 marks the right-hand neighbour, not an upper
            ' one.
            If trg3 = 1 Then
                For c = 1 To 61 'les dizaines
                    For d = 1 To 5 Step 2 'les unités

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_6.Left - 30 = ctrl2.Left And triangle1_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61 'les dizaines
                    For g = 1 To 5 Step 2 'les unités

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls


                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, with the piece at Left 70, Top 153, only a
                                    ' placed piece at Left 100, Top 153 counts as its right-hand
                                    ' neighbour.
                                    If triangle1_6.Left + 30 = ctrl3.Left And triangle1_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_6.Top = triangle1_1.Top
                                            triangle1_6.Left = triangle1_1.Left
                                            triangle1_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The occupancy check runs once more, this time on the spot below the anchor where
            ' this case placed the piece.
            For h = 1 To 61 'les dizaines
                For i = 2 To 6 Step 2 'les unités

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_6.Top = ctrl4.Top And triangle1_6.Left = ctrl4.Left And ctrl4.Name <> "triangle1_6" Then
                                    triangle1_6.Enabled = True
                                    triangle1_6.Top = triangle1_1.Top
                                    triangle1_6.Left = triangle1_1.Left
                                    triangle1_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's bottom number, chiffre2b, with this piece's top number, 6.
            ' Row 2 pairs chiffre3d with 5, and row 3 pairs chiffre4g with 3.
            If trg3 = 1 Then
                Dim formcalculseul = New calculseul
                formcalculseul.Show()
                If operation = 1 Then
                    formcalculseul.chiffre1.Text = chiffre2b
                    formcalculseul.chiffre2.Text = chiffre1h
                    formcalculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        formcalculseul.chiffre1.Text = chiffre2b
                        formcalculseul.chiffre2.Text = chiffre1h
                    Else
                        formcalculseul.chiffre1.Text = chiffre1h
                        formcalculseul.chiffre2.Text = chiffre2b
                    End If
                    formcalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        formcalculseul.chiffre1.Text = chiffre2b
                        formcalculseul.chiffre2.Text = chiffre1h
                    Else
                        formcalculseul.chiffre1.Text = chiffre1h
                        formcalculseul.chiffre2.Text = chiffre2b
                    End If
                    formcalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        formcalculseul.chiffre1.Text = chiffre2b
                        formcalculseul.chiffre2.Text = chiffre1h
                    Else
                        formcalculseul.chiffre1.Text = chiffre1h
                        formcalculseul.chiffre2.Text = chiffre2b
                    End If
                    formcalculseul.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre3.Text = chiffre3d
                        formcalculseul.chiffre4.Text = chiffre1g
                        formcalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            formcalculseul.chiffre3.Text = chiffre3d
                            formcalculseul.chiffre4.Text = chiffre1g
                        Else
                            formcalculseul.chiffre3.Text = chiffre1g
                            formcalculseul.chiffre4.Text = chiffre3d
                        End If
                        formcalculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 carries the right-hand neighbour in this case, so it pairs chiffre4g with
                ' this piece's right number, chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        formcalculseul.chiffre5.Text = chiffre4g
                        formcalculseul.chiffre6.Text = chiffre1d
                        formcalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            formcalculseul.chiffre5.Text = chiffre4g
                            formcalculseul.chiffre6.Text = chiffre1d
                        Else
                            formcalculseul.chiffre5.Text = chiffre1d
                            formcalculseul.chiffre6.Text = chiffre4g
                        End If
                        formcalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            formcalculseul.chiffre5.Text = chiffre4g
                            formcalculseul.chiffre6.Text = chiffre1d
                        Else
                            formcalculseul.chiffre5.Text = chiffre1d
                            formcalculseul.chiffre6.Text = chiffre4g
                        End If
                        formcalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            formcalculseul.chiffre5.Text = chiffre4g
                            formcalculseul.chiffre6.Text = chiffre1d
                        Else
                            formcalculseul.chiffre5.Text = chiffre1d
                            formcalculseul.chiffre6.Text = chiffre4g
                        End If
                        formcalculseul.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are marked with "/" as in the other cases, here driven by trd3
                ' and trh3.
                If trd3 = 0 Then
                    formcalculseul.chiffre3.Text = "/"
                    formcalculseul.chiffre4.Text = "/"
                    formcalculseul.resultat2.Text = "/"
                    formcalculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    formcalculseul.chiffre5.Text = "/"
                    formcalculseul.chiffre6.Text = "/"
                    formcalculseul.resultat3.Text = "/"
                    formcalculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    formcalculseul.total.Text = "/"
                    formcalculseul.total.Enabled = False
                End If

                ' The prefixes follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    formcalculseul.m1.Text = nombrechiffre & " x"
                    formcalculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        formcalculseul.m3.Text = nombrechiffre & " x"
                        formcalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        formcalculseul.m5.Text = nombrechiffre & " x"
                        formcalculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' When no case found an anchor, the piece returns to triangle1_1's spot, and no form opens
        ' and no count is added.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_6.Top = triangle1_1.Top
            triangle1_6.Left = triangle1_1.Left
        End If

        ' At most one trg flag can be 1, because each later case runs only while the earlier flags
        ' are 0. A successful drop therefore adds exactly one to compteurtriangle, and the new
        ' value is written into compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
