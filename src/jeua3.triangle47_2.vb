' Handles the release of the draggable triangle47_2 piece on Panel1 by trying to snap it against a
' triangle already fixed on the board: first to that triangle's right, then to its left, then
' below it, each attempt running only when the earlier ones did not snap. A snap is accepted only
' when couleur_triangle, called with the neighbour's side key in couleur1, leaves an allowed value
' in couleur. The neighbour's number is then fetched through chiffrage and paired with one of this
' piece's own side numbers chiffre1g, chiffre1d and chiffre1h. Once the piece is fixed, two more
' neighbouring slots are tested by exact position, and any wrong colour or clash with a fixed
' even-numbered piece sends the piece back to triangle47_1's position. Each successful snap opens
' a new calculseul form holding one to three operations whose sign follows operation, and raises
' the counter shown in compteur.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over the piece, with e.button compared to 2 for the
    ''' swap and to 1 for ending a drag. A path that leaves the piece unsnapped either resets it to
    ''' triangle47_1's position and exits early, or falls through to the final reset at the end.
    ''' </summary>
    Private Sub triangle47_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_2.MouseUpEvent
        ' Button 2 hides this piece and shows triangle47_3 in its place, brought to the front. The
        ' rest of the handler does not run for triangle47_2.
        If e.button = 2 Then
            triangle47_2.Visible = False
            triangle47_3.Visible = True
            triangle47_3.BringToFront()
            Exit Sub

        End If


        ' Clearing _mouseDown ends the drag for button 1; any other button except 2, which already
        ' exited, reaches the snapping logic without touching it.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' trg1, trg2 and trg3 mark which of the three placements snapped, and the trd and trh
        ' flags with the same digit mark which extra neighbours matched for that placement. All
        ' nine are cleared first so the tests and form filling below see only this drop's results.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own side numbers use the same suffixes the code pairs on: chiffre1g is
        ' always set against a neighbour's d number, chiffre1d against a g number, and chiffre1h
        ' against a b number.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 2

        ' First attempt, placing the piece to the right of a fixed triangle. Only suffixes 1, 3
        ' and 5 are searched, across indexes 1 to 61, which gives 183 candidate names, and each
        ' name is found by a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as fixed, because a snap disables the piece it
                        ' places. The piece must also be high enough: with socle1.Top at 500 and a
                        ' triangle height of 50, only a Top below 450 qualifies.
                        If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d" for that triangle's d side.
                            ' couleur_triangle is called with this key in couleur1, and the test
                            ' below reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' A 10 pixel window each way around the slot 30 px right of the
                            ' neighbour on the same Top. With the neighbour at Left 100, any piece
                            ' Left from 120 to 140 snaps; for example 125 gives 125 - 130 = -5.
                            If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left + 30) <= 10 And triangle47_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 lets the neighbour's d side attach. Its
                                ' number comes from chiffrage, driven by the key in chiffre and
                                ' read back from chiffred. The scan does not stop at a hit, so a
                                ' later matching control would overwrite chiffre2d and the
                                ' position.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle47_2.Top = ctrl.Top
                                    triangle47_2.Left = ctrl.Left + 30
                                    ' Disabling the piece fixes it, and it also makes the piece
                                    ' match itself in the overlap scans below, which is why they
                                    ' skip its own name.
                                    triangle47_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A neighbour that is close but has the wrong colour rejects
                                    ' the drop at once. The piece goes back to triangle47_1's
                                    ' spot, and no later attempt, form or counter update runs.
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    Exit Sub
                                End If

                            End If


                        End If

                    End If
                Next
            Next b
        Next a

        ' With the piece fixed, its right-hand slot is checked exactly, with no tolerance. A fixed
        ' triangle at the piece's Left + 30 on the same Top is compared on its g side, where only
        ' couleur 2 or 4 is allowed; a piece at Left 130 needs a neighbour at exactly Left 160.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle47_2.Left + 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The snap already disabled the piece here, so this reset
                                        ' also re-enables it, undoing the snap.
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Next the slot exactly 53 pixels above the piece on the same Left, which contributes its
        ' b number. Any couleur from 1 to 4 is accepted, so only a value outside that range
        ' rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        triangle47_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' The overlap check runs after the first attempt whether or not it snapped. It searches
        ' suffixes 2, 4 and 6, and a fixed one at exactly this piece's Top and Left sends the
        ' piece back and exits. Skipping the name triangle47_2 matters because the snapped piece
        ' is disabled and always sits at its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                triangle47_2.Enabled = True
                                triangle47_2.Top = triangle47_1.Top
                                triangle47_2.Left = triangle47_1.Left
                                triangle47_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' Each successful first attempt opens a new calculseul window, and its fields are filled
        ' after Show. Row 1 always pairs the neighbour's d number chiffre2d with this piece's
        ' chiffre1g.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()

            ' The value of operation picks the sign of every row: 1 adds, and 2 subtracts with the
            ' larger operand first, so 3 and 7 show as 7 - 3. Equal values take the Else order,
            ' which shows the same numbers. Any other value of operation sets no operands or sign
            ' here.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication puts the operands in random order. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is always 1 or 2; for example Rnd 0.73 gives Int(2.46) =
                ' 2, which puts chiffre1g first. Randomize reseeds from the system timer each
                ' time.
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
                ' Division also puts the larger number first, so 7 and 3 show as 7 : 3 rather than
                ' 3 : 7.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number chiffre3g with chiffre1d under the same ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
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
            ' Row 3 is filled only when the neighbour above matched, pairing its b number
            ' chiffre4b with chiffre1h.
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

            ' A row with no matching neighbour shows "/" in both operands and in its disabled
            ' result box. The total box is disabled only when both extra rows are missing, so it
            ' stays available whenever at least two rows are filled.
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
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Row 1 always gets the prefix, while rows 2 and 3 get it only when
            ' their neighbour matched.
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
        ' Second attempt, reached only when the first did not snap, placing the piece to the left
        ' of a fixed triangle and comparing that triangle's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10 pixel window, now around the slot 30 px left of the
                                ' neighbour; with the neighbour at Left 100 it accepts piece Lefts
                                ' from 60 to 80. Only couleur 2 or 4 is allowed for the g side.
                                If triangle47_2.Top - ctrl.Top <= 10 And triangle47_2.Top - ctrl.Top >= -10 And triangle47_2.Left - (ctrl.Left - 30) <= 10 And triangle47_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_2.Top = ctrl.Top
                                        triangle47_2.Left = ctrl.Left - 30
                                        triangle47_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' After snapping left, the triangle exactly 30 px further left on the same Top is
            ' checked on its d side with couleur 1 or 4. It supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' The slot 53 px above is tested exactly as in the first attempt and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle47_2.Top - 53 = ctrl3.Top And triangle47_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left
                                            triangle47_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If


            ' This is the same overlap check as after the first attempt, reached only when the
            ' first attempt did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left
                                    triangle47_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The second form pairs chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4b with chiffre1h in row 3. It uses the same sign and ordering
            ' rules as the first form.
            If trg2 = 1 Then
                Dim calculseul22 As New calculseul
                calculseul22.Show()
                If operation = 1 Then
                    calculseul22.chiffre1.Text = chiffre2g
                    calculseul22.chiffre2.Text = chiffre1d
                    calculseul22.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul22.chiffre1.Text = chiffre2g
                        calculseul22.chiffre2.Text = chiffre1d
                    Else
                        calculseul22.chiffre1.Text = chiffre1d
                        calculseul22.chiffre2.Text = chiffre2g
                    End If
                    calculseul22.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul22.chiffre3.Text = chiffre3d
                        calculseul22.chiffre4.Text = chiffre1g
                        calculseul22.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul22.chiffre3.Text = chiffre3d
                            calculseul22.chiffre4.Text = chiffre1g
                        Else
                            calculseul22.chiffre3.Text = chiffre1g
                            calculseul22.chiffre4.Text = chiffre3d
                        End If
                        calculseul22.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul22.chiffre5.Text = chiffre4b
                        calculseul22.chiffre6.Text = chiffre1h
                        calculseul22.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul22.chiffre5.Text = chiffre4b
                            calculseul22.chiffre6.Text = chiffre1h
                        Else
                            calculseul22.chiffre5.Text = chiffre1h
                            calculseul22.chiffre6.Text = chiffre4b
                        End If
                        calculseul22.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul22.chiffre5.Text = chiffre4b
                            calculseul22.chiffre6.Text = chiffre1h
                        Else
                            calculseul22.chiffre5.Text = chiffre1h
                            calculseul22.chiffre6.Text = chiffre4b
                        End If
                        calculseul22.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul22.chiffre5.Text = chiffre4b
                            calculseul22.chiffre6.Text = chiffre1h
                        Else
                            calculseul22.chiffre5.Text = chiffre1h
                            calculseul22.chiffre6.Text = chiffre4b
                        End If
                        calculseul22.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul22.chiffre3.Text = "/"
                    calculseul22.chiffre4.Text = "/"
                    calculseul22.resultat2.Text = "/"
                    calculseul22.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calculseul22.chiffre5.Text = "/"
                    calculseul22.chiffre6.Text = "/"
                    calculseul22.resultat3.Text = "/"
                    calculseul22.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul22.total.Text = "/"
                    calculseul22.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul22.m1.Text = nombrechiffre & " x"
                    calculseul22.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul22.m3.Text = nombrechiffre & " x"
                        calculseul22.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul22.m5.Text = nombrechiffre & " x"
                        calculseul22.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side placement snapped. The piece goes 53 px
        ' below a fixed triangle whose b side is compared, and any couleur from 1 to 4 is
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle47_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window centres on the spot 53 px below the neighbour. With
                                ' the neighbour at Top 200 and Left 100, a piece at Top 258 and
                                ' Left 95 gives 258 - 200 - 53 = 5 and 95 - 100 = -5, so it snaps
                                ' to Top 253, Left 100.
                                If triangle47_2.Top - ctrl.Top - 53 <= 10 And triangle47_2.Top - ctrl.Top - 53 >= -10 And triangle47_2.Left - ctrl.Left <= 10 And triangle47_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_2.Top = ctrl.Top + 53
                                        triangle47_2.Left = ctrl.Left
                                        triangle47_2.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle47_2.Top = triangle47_1.Top
                                        triangle47_2.Left = triangle47_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' After snapping below, the triangle exactly 30 px to the left on the same Top must
            ' show couleur 1 or 4 on its d side. It supplies chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle47_2.Left - 30 = ctrl2.Left And triangle47_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left

                                            triangle47_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' The triangle exactly 30 px to the right is compared on its g side with couleur 2 or
            ' 4 and supplies chiffre4g. In this attempt the right neighbour, not one above, fills
            ' row 3 and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle47_2.Left + 30 = ctrl3.Left And triangle47_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle47_2.Top = triangle47_1.Top
                                            triangle47_2.Left = triangle47_1.Left

                                            triangle47_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If


            ' The overlap check runs again here, reached only when both earlier attempts did not
            ' snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_2.Top = ctrl4.Top And triangle47_2.Left = ctrl4.Left And ctrl4.Name <> "triangle47_2" Then
                                    triangle47_2.Enabled = True
                                    triangle47_2.Top = triangle47_1.Top
                                    triangle47_2.Left = triangle47_1.Left

                                    triangle47_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The third form pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
            ' row 2, and chiffre4g with chiffre1d in row 3.
            If trg3 = 1 Then
                Dim calculseul33 As New calculseul
                calculseul33.Show()

                If operation = 1 Then
                    calculseul33.chiffre1.Text = chiffre2b
                    calculseul33.chiffre2.Text = chiffre1h
                    calculseul33.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul33.chiffre1.Text = chiffre2b
                        calculseul33.chiffre2.Text = chiffre1h
                    Else
                        calculseul33.chiffre1.Text = chiffre1h
                        calculseul33.chiffre2.Text = chiffre2b
                    End If
                    calculseul33.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul33.chiffre1.Text = chiffre2b
                        calculseul33.chiffre2.Text = chiffre1h
                    Else
                        calculseul33.chiffre1.Text = chiffre1h
                        calculseul33.chiffre2.Text = chiffre2b
                    End If
                    calculseul33.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul33.chiffre1.Text = chiffre2b
                        calculseul33.chiffre2.Text = chiffre1h
                    Else
                        calculseul33.chiffre1.Text = chiffre1h
                        calculseul33.chiffre2.Text = chiffre2b
                    End If
                    calculseul33.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre3.Text = chiffre3d
                        calculseul33.chiffre4.Text = chiffre1g
                        calculseul33.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If

                        calculseul33.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul33.chiffre3.Text = chiffre3d
                            calculseul33.chiffre4.Text = chiffre1g
                        Else
                            calculseul33.chiffre3.Text = chiffre1g
                            calculseul33.chiffre4.Text = chiffre3d
                        End If
                        calculseul33.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul33.chiffre5.Text = chiffre4g
                        calculseul33.chiffre6.Text = chiffre1d
                        calculseul33.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul33.chiffre5.Text = chiffre4g
                            calculseul33.chiffre6.Text = chiffre1d
                        Else
                            calculseul33.chiffre5.Text = chiffre1d
                            calculseul33.chiffre6.Text = chiffre4g
                        End If
                        calculseul33.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul33.chiffre5.Text = chiffre4g
                            calculseul33.chiffre6.Text = chiffre1d
                        Else
                            calculseul33.chiffre5.Text = chiffre1d
                            calculseul33.chiffre6.Text = chiffre4g
                        End If
                        calculseul33.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul33.chiffre5.Text = chiffre4g
                            calculseul33.chiffre6.Text = chiffre1d
                        Else
                            calculseul33.chiffre5.Text = chiffre1d
                            calculseul33.chiffre6.Text = chiffre4g
                        End If
                        calculseul33.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul33.chiffre3.Text = "/"
                    calculseul33.chiffre4.Text = "/"
                    calculseul33.resultat2.Text = "/"
                    calculseul33.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calculseul33.chiffre5.Text = "/"
                    calculseul33.chiffre6.Text = "/"
                    calculseul33.resultat3.Text = "/"
                    calculseul33.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul33.total.Text = "/"
                    calculseul33.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul33.m1.Text = nombrechiffre & " x"
                    calculseul33.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul33.m3.Text = nombrechiffre & " x"
                        calculseul33.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul33.m5.Text = nombrechiffre & " x"
                        calculseul33.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        ' No attempt snapped and none exited early, so the piece returns to triangle47_1's
        ' position. Its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_2.Top = triangle47_1.Top
            triangle47_2.Left = triangle47_1.Left
        End If
        ' Only drops that snapped and passed every neighbour and overlap test reach this point,
        ' because a failure exits earlier. So the counter counts completed placements only.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
