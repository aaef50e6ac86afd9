' Handles the release of the draggable triangle5_2 piece on Panel1. It tries to attach the piece
' to a piece already placed there, snapping it into place when the touching sides have matching
' couleur values, and otherwise sends it back to where triangle5_1 sits. Three anchoring modes are
' tried in order and recorded in trg1, trg2 and trg3, so a later mode runs only when the earlier
' ones found nothing. After anchoring, the remaining sides are checked against exact grid offsets,
' and landing on an occupied square undoes the move. An accepted drop opens one calculseul window
' holding operand pairs built from the piece's own numbers and its neighbours' numbers, and it
' raises the shared counter compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every path through this handler either leaves the piece snapped and disabled or puts it back
    ''' at triangle5_1's position. Enabled = 0 is what marks a piece as placed, both for this piece
    ''' and for the neighbours the scans look for.
    ''' </summary>
    Private Sub triangle5_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_2.MouseUpEvent
        ' A right click swaps the piece for triangle5_3. The sub returns here, so the placement
        ' checks below do not run against triangle5_2.
        If e.button = 2 Then

            triangle5_2.Visible = 0
            triangle5_3.Visible = 1
            triangle5_3.BringToFront()
            Exit Sub

        End If
        ' Only a left release ends the drag. Any other button that is not a right click still goes
        ' through the placement logic, with _mouseDown left as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If
        ' These nine flags are not local. The trg flags record which anchoring mode succeeded, and
        ' the trd and trh flags record which extra sides matched. Without this reset, a flag set
        ' by an earlier drop would carry over into the window filling below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers for its g, d and h sides. Each one is paired with the
        ' number a neighbour shows on the touching side when the calculseul rows are filled.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1h = 8

        ' The first anchoring mode looks for a placed piece to the left. Names run from
        ' triangle1_1 to triangle61_5 with odd suffixes only. Each name is searched for in
        ' Panel1.Controls, so a name with no matching control is simply skipped.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then


                        ' Only placed neighbours count, and only while the piece is higher than
                        ' one piece height above socle1. For example, with socle1.Top at 500 and
                        ' triangle1_1.Height at 50, the piece's Top must be less than 450. The
                        ' later side checks in this mode do not repeat this height test.
                        If ctrl.Enabled = 0 And triangle5_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 gives couleur1 = "coul12_3d". The tests below read
                            ' couleur after couleur_triangle runs, so the colour comes from the d
                            ' side of the control being scanned.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The snap tolerance is 10 pixels each way around the square 30 pixels
                            ' right of the placed piece. Example: a piece placed at Top 200, Left
                            ' 100 and a drop at Top 205, Left 137 give 205 - 200 = 5 and 137 - 130
                            ' = 7. Both are in range, so the piece snaps to Top 200, Left 130.
                            If ((triangle5_2.Top - ctrl.Top) <= 10 And (triangle5_2.Top - ctrl.Top) >= -10) And ((triangle5_2.Left - (ctrl.Left + 30) <= 10 And triangle5_2.Left - (ctrl.Left + 30) >= -10)) Then


                                ' Couleur 1 or 4 on the neighbour's d side is accepted. Any other
                                ' value within the tolerance sends the piece back to triangle5_1
                                ' and ends the handler without trying the other modes.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' This is the neighbour's number for the touching side. It is
                                    ' paired later with chiffre1g in the first calculseul row.
                                    chiffre2d = chiffred

                                    triangle5_2.Top = ctrl.Top

                                    triangle5_2.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed. The scan does not
                                    ' stop here, so every remaining odd-suffixed control is still
                                    ' visited. Because triangle5_2 has an even suffix, it never
                                    ' matches itself in this scan.
                                    triangle5_2.Enabled = 0

                                    trg1 = 1

                                Else
                                    ' Enabled is not changed on this rejection, unlike the
                                    ' rejections in the side checks below, which run after the
                                    ' piece has been disabled.
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Once snapped, the piece sits on the grid, so the right-hand neighbour must be exactly 30
        ' pixels to the right at the same Top. That is why exact equality is used here instead of
        ' a tolerance.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' The g suffix is read here because this control lies on the
                                ' right, beside the piece's d side.
                                If ((triangle5_2.Left + 30) = ctrl2.Left) And (triangle5_2.Top = ctrl2.Top) Then


                                    ' The neighbour's g side must have couleur 3 or 4. A mismatch
                                    ' undoes the snap completely: the piece goes back to
                                    ' triangle5_1's place and is enabled again. trg1 stays 1, but
                                    ' the handler exits before the window and counter code.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = 1
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This is the check above the piece. A placed piece whose Top is exactly 53 pixels
        ' smaller, at the same Left, faces this piece's h side, and its b side needs couleur 2 or
        ' 4. Example: a piece at Top 200, Left 130 looks for a neighbour at Top 147, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                If ((triangle5_2.Top - 53) = ctrl3.Top) And (triangle5_2.Left = ctrl3.Left) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If


        ' This overlap guard runs over the even-suffixed pieces, triangle1_2 to triangle61_6. It
        ' runs whether or not an anchor was found. On a hit it returns the piece to triangle5_1
        ' before any window opens or the counter changes.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = 0 Then


                            ' The name test excludes the piece itself. After snapping, it is
                            ' disabled and would otherwise always match its own position.
                            If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then

                                triangle5_2.Enabled = 1
                                triangle5_2.Top = triangle5_1.Top
                                triangle5_2.Left = triangle5_1.Left
                                triangle5_2.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        ' An accepted drop in this mode opens one calculseul window. Row 1 always holds the
        ' anchoring pair, while rows 2 and 3 are filled only for the sides flagged by trd1 and
        ' trh1. Its controls are written after Show.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' operation picks the sign. With 1, the neighbour's value goes first. With 2 and 4,
            ' the value that compares greater goes first. With 3, the order is chosen at random.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd + 1) is 1 or 2. For example, Rnd at 0.73 gives Int(2.46) = 2, and the
                ' piece's own number goes first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's g value with this piece's d value, using
            ' the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If


            ' The third row pairs the upper neighbour's b value with this piece's h value, again
            ' with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Rows for sides without a neighbour are filled with "/" and their result boxes are
            ' disabled. This leaves only the rows for matched sides open.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = 0
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = 0
            End If
            ' The total box is disabled only when row 1 is the single filled row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each filled operand gets an m label of nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". Labels m3 to m6 are set
            ' only for the rows that exist.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The second anchoring mode is tried only when no neighbour on the left was found. Here
        ' the piece attaches to the left of a placed piece, which must show couleur 3 or 4 on its
        ' g side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = 0 And triangle5_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The tolerance is the same 10 pixels each way, now around the
                                ' square 30 pixels left of the placed piece. For example, a piece
                                ' placed at Left 100 targets Left 70, so a drop at Left 64 (a
                                ' difference of -6) snaps there.
                                If (triangle5_2.Top - ctrl.Top) <= 10 And (triangle5_2.Top - ctrl.Top) >= -10 And triangle5_2.Left - (ctrl.Left - 30) <= 10 And triangle5_2.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle5_2.Top = ctrl.Top

                                        triangle5_2.Left = ctrl.Left - 30

                                        triangle5_2.Enabled = 0

                                        trg2 = 1
                                        ' gauche records that the piece was attached in this mode.
                                        ' It is set here and is not read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The d side of a placed piece exactly 30 pixels to the left must have couleur 1 or 4.
            ' Its value becomes chiffre3d for row 2, and a mismatch undoes the snap as in the
            ' first mode.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle5_2.Left - 30) = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This is the same check above the piece as in the first mode, with the result stored
            ' in chiffre4b for row 3.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If (triangle5_2.Top - 53) = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap guard runs again inside this mode, so the position reached by this
            ' mode's own snap is also checked.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then


                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then

                                    triangle5_2.Enabled = 1
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' Row 1 pairs the right neighbour's g value with this piece's d value. Row 2 pairs the
            ' left neighbour's d value with chiffre1g, and row 3 pairs the upper neighbour's b
            ' value with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If



                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If


                ' The "/" filling and the disabling work as in the first mode, but are driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third anchoring mode is tried only when neither side mode matched. Here the piece is
        ' hung below a placed piece whose b side has couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = 0 And triangle5_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' The tolerance is 10 pixels each way around the square 53 pixels
                                ' below the placed piece, at the same Left. Example: a piece
                                ' placed at Top 147, Left 130 and a drop at Top 195, Left 134 give
                                ' 195 - 147 - 53 = -5 and 134 - 130 = 4. The piece therefore snaps
                                ' to Top 200, Left 130.
                                If (triangle5_2.Top - ctrl.Top - 53) <= 10 And (triangle5_2.Top - ctrl.Top - 53) >= -10 And (triangle5_2.Left - ctrl.Left <= 10 And triangle5_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle5_2.Top = ctrl.Top + 53

                                        triangle5_2.Left = ctrl.Left

                                        triangle5_2.Enabled = 0

                                        trg3 = 1

                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next ctrl
                Next b
            Next a

            ' A placed piece exactly 30 pixels to the left must show couleur 1 or 4 on its d side.
            ' Its value goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle5_2.Left - 30 = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = 1
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' A placed piece exactly 30 pixels to the right must show couleur 3 or 4 on its g
            ' side. Its value is stored in chiffre4g and sets trh3, so in this mode row 3 holds
            ' the right-hand side, not a side above the piece.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If (triangle5_2.Left + 30) = ctrl3.Left And triangle5_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap guard is repeated for the position reached by this mode.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then


                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then

                                    triangle5_2.Enabled = 1
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Row 1 pairs the upper neighbour's b value with chiffre1h. Row 2 pairs the left
            ' neighbour's d value with chiffre1g, and row 3 pairs the right neighbour's g value
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are filled and disabled the same way as in the other modes, this
                ' time driven by trd3 and trh3.
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = 0
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode anchored the piece, for instance because the drop was too low or too far from
        ' every placed piece, so it returns to triangle5_1's position. No snap happened on this
        ' path, so Enabled was never changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_2.Top = triangle5_1.Top
            triangle5_2.Left = triangle5_1.Left
        End If

        ' compteurtriangle grows by one for each accepted drop, and compteur shows the new value.
        ' Every rejection exits earlier, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
