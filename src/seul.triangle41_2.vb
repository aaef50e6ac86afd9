' Handles the release of the draggable piece triangle41_2 over Panel1. A right-button release
' swaps it for triangle41_3. Any other release tries to snap it against one placed piece in three
' ways, in fixed order: to that piece's right, to its left, or under it. After a snap, two more
' scans look for further neighbours, and an overlap scan can reject the spot. A surviving snap
' opens a calculseul form with up to three arithmetic pairs built from neighbour values and this
' piece's own values; otherwise the piece returns to triangle41_1's position. The shared fields
' couleur1 and chiffre are set before each couleur_triangle or chiffrage call, and couleur,
' chiffred, chiffreg or chiffreb are read right after it.
Partial Public Class seul
    Inherits Form

   ''' <summary>
   ''' Runs on every button release over the piece. The three placement attempts are chained: the
   ''' second runs only if the first did not snap, and the third only if neither did. So the first
   ''' attempt that snaps decides which neighbours and which pairs are used.
   ''' </summary>
   Private Sub triangle41_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_2.MouseUpEvent
        ' Button 2 is the right button. It only swaps the visible piece for triangle41_3 and
        ' brings it to the front. It returns before any placement logic, so no flag or counter
        ' changes.
        If e.button = 2 Then
            triangle41_2.Visible = False
            triangle41_3.Visible = True
            triangle41_3.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. The placement logic below runs for any
        ' button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The tr flags are not local, so they keep old values between calls and must be cleared
        ' before the branches below test them for 0. The digit gives the attempt (1 right of, 2
        ' left of, 3 under a placed piece). trg marks the snap itself, and trd and trh mark the
        ' extra neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own values: 1 for g, 5 for d and 1 for h. Each pair written into
        ' calculseul combines one of them with the value read from the touching face of a
        ' neighbour.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 1
        ' First attempt: find a placed piece whose right side this piece can sit against.
        ' Candidate names run from triangle1_1 to triangle61_5, odd second numbers only. Each name
        ' costs a full pass over Panel1.Controls, so the scan makes 183 passes.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built as text, so a control can only be found if it follows this
                ' exact naming pattern.
                triangle = "triangle" & a & "_" & b
                For Each Ctrl In Panel1.Controls
                    If Ctrl.Name = triangle Then
                        ' A disabled piece counts as placed, and this piece is disabled itself
                        ' once it snaps. A snap is also refused unless Top is above socle1.Top
                        ' minus triangle1_1's height. For example, with socle1.Top 500 and a
                        ' height of 50, Top must be under 450.
                        If Ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from character 9 keeps the index part of the name. For
                            ' "triangle12_3" it gives "12_3", so couleur1 becomes "coul12_3d". A
                            ' length of 12 just takes the rest of the name.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call must come before
                            ' the position test. It runs for every placed candidate, even ones too
                            ' far away to match.
                            couleur_triangle()
                            ' The snap window is 10 pixels either way around the spot 30 to the
                            ' right of the candidate, at the same Top. Example: a candidate at Top
                            ' 100, Left 200 and a drop at Top 105, Left 236 give differences 5 and
                            ' 6. Both pass, and the piece moves to exactly Top 100, Left 230.
                            If triangle41_2.Top - Ctrl.Top <= 10 And triangle41_2.Top - Ctrl.Top >= -10 And triangle41_2.Left - (Ctrl.Left + 30) <= 10 And triangle41_2.Left - (Ctrl.Left + 30) >= -10 Then
                                ' The candidate's d face accepts only couleur 1 or 4. Any other
                                ' value sends the piece back to triangle41_1's spot and leaves the
                                ' handler, so the other attempts are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage takes the same kind of name string as
                                    ' couleur_triangle. Its result in chiffred is copied into
                                    ' chiffre2d at once, because later scans call chiffrage again.
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap scans below compare positions with exact
                                    ' equality, not a window.
                                    triangle41_2.Top = Ctrl.Top
                                    triangle41_2.Left = Ctrl.Left + 30
                                    triangle41_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to triangle41_1's
                                    ' position. Enabled is not touched, since this attempt had not
                                    ' yet cleared it.
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next Ctrl
            Next b
        Next a

        ' Second neighbour for the first attempt: a placed piece exactly 30 pixels further right,
        ' at the same Top, touching with its g face. With the piece at Top 100, Left 230, this
        ' matches a placed piece at Top 100, Left 260.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each Ctrl2 In Panel1.Controls
                        If Ctrl2.Name = triangle2 Then
                            If Ctrl2.Enabled = False Then
                                ' The suffix g selects the neighbour's g face, the one facing this
                                ' piece's d side.
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_2.Left + 30 = Ctrl2.Left And triangle41_2.Top = Ctrl2.Top Then
                                    ' The g face accepts couleur 2 or 4. A mismatch now undoes a
                                    ' snap that already happened: the piece returns to
                                    ' triangle41_1's spot and is enabled again so it can be
                                    ' dragged once more.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the left operand of the second pair.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next Ctrl2
                Next d
            Next c
        End If
        ' Third neighbour: a placed piece exactly 53 pixels higher at the same Left, touching with
        ' its b face. With the piece at Top 153, Left 230, that is a piece at Top 100, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each Ctrl3 In Panel1.Controls
                        If Ctrl3.Name = triangle3 Then
                            If Ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_2.Top - 53 = Ctrl3.Top And triangle41_2.Left = Ctrl3.Left Then
                                    ' Any couleur from 1 to 4 is accepted on a b face. Other
                                    ' values undo the snap as above.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third pair.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        triangle41_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next Ctrl3
                Next g
            Next f
        End If

        ' Overlap check: a disabled piece with an even second number (_2, _4 or _6) at exactly
        ' this Top and Left means the spot is taken. The piece is then returned and re-enabled.
        ' This scan runs even when the first attempt did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each Ctrl4 In Panel1.Controls
                    If Ctrl4.Name = triangle4 Then
                        If Ctrl4.Enabled = False Then
                            ' triangle41_2 itself is in the scanned names and is disabled after a
                            ' snap. The name test keeps it from matching its own position.
                            If triangle41_2.Top = Ctrl4.Top And triangle41_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle41_2" Then
                                triangle41_2.Enabled = True
                                triangle41_2.Top = triangle41_1.Top
                                triangle41_2.Left = triangle41_1.Left
                                triangle41_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next Ctrl4
            Next i
        Next h

        ' A first-attempt snap that passed every check opens a new calculseul form. Each row's
        ' operand order and sign depend on operation, from 1 to 4. For any other value, no branch
        ' below writes a row.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Addition puts the neighbour's value first. For example, chiffre2d 3 with chiffre1g 1
            ' gives "3 + 1".
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the difference is not negative.
                ' chiffre2d 0 against chiffre1g 1 gives "1 - 0". Equal values go to the Else
                ' branch, which shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd() lies in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands like subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's g value with this piece's d value 5.
            ' For example, chiffre3g 2 under operation 2 gives "5 - 2".
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's b value with chiffre1h, which is 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row whose neighbour was not found shows "/" in both operands and in its answer
            ' box, and that box is disabled. With neither extra neighbour, the total box is
            ' disabled too, leaving only the first row to answer.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 shows "3 x". Labels for rows that
            ' were not filled are left as they are.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        ' Second attempt, reached only if the first found nothing: the piece may sit 30 pixels
        ' left of a placed piece, against that piece's g face, which accepts couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then
                            If Ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same 10 pixels, now around the spot 30 to the
                                ' left. A candidate at Top 100, Left 200 and a drop at Top 92,
                                ' Left 178 give differences -8 and 8. The piece snaps to Top 100,
                                ' Left 170.
                                If triangle41_2.Top - Ctrl.Top <= 10 And triangle41_2.Top - Ctrl.Top >= -10 And triangle41_2.Left - (Ctrl.Left - 30) <= 10 And triangle41_2.Left - (Ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_2.Top = Ctrl.Top
                                        triangle41_2.Left = Ctrl.Left - 30
                                        triangle41_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next Ctrl
                Next b
            Next a

            ' The second neighbour is now 30 pixels further left, touching with its d face, which
            ' accepts couleur 1 or 4. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = triangle2 Then
                                If Ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_2.Left - 30 = Ctrl2.Left And triangle41_2.Top = Ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next Ctrl2
                    Next d
                Next c
            End If
            ' The upper-neighbour check is the same as in the first attempt and also fills
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = triangle3 Then
                                If Ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_2.Top - 53 = Ctrl3.Top And triangle41_2.Left = Ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next Ctrl3
                    Next g
                Next f
            End If

            ' The overlap check repeats because this attempt snapped to a different spot than the
            ' first.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = triangle4 Then
                            If Ctrl4.Enabled = False Then
                                If triangle41_2.Top = Ctrl4.Top And triangle41_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h
            ' The form is filled as in the first attempt, but the first row now pairs the
            ' neighbour's g value chiffre2g with this piece's d value 5. The second row pairs
            ' chiffre3d with chiffre1g, which is 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 7 against chiffre1d 5 under operation 2 gives "7 -
                    ' 5". chiffre2g 2 gives "5 - 2".
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Filled only when a piece was found 30 pixels further left. Otherwise the "/"
                ' placeholders below take over these boxes.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third row matches the first attempt's, using chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules are the same as in the first attempt, driven here by trd2
                ' and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side attempt snapped: the piece goes 53 pixels
        ' under a placed piece, against its b face, which accepts any couleur from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then
                            If Ctrl.Enabled = False And triangle41_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is 10 pixels around the spot 53 below the candidate.
                                ' A candidate at Top 100, Left 200 and a drop at Top 160, Left 195
                                ' give 160 - 100 - 53 = 7 and -5. The piece snaps to Top 153, Left
                                ' 200.
                                If triangle41_2.Top - Ctrl.Top - 53 <= 10 And triangle41_2.Top - Ctrl.Top - 53 >= -10 And triangle41_2.Left - Ctrl.Left <= 10 And triangle41_2.Left - Ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_2.Top = Ctrl.Top + 53
                                        triangle41_2.Left = Ctrl.Left
                                        triangle41_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_2.Top = triangle41_1.Top
                                        triangle41_2.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next Ctrl
                Next b
            Next a
            ' Under a piece, the two extra neighbours are side neighbours, not one above. The
            ' second is 30 pixels to the left with its d face, and the third is 30 pixels to the
            ' right with its g face.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each Ctrl2 In Panel1.Controls
                            If Ctrl2.Name = triangle2 Then
                                If Ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_2.Left - 30 = Ctrl2.Left And triangle41_2.Top = Ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next Ctrl2
                    Next d
                Next c
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each Ctrl3 In Panel1.Controls
                            If Ctrl3.Name = triangle3 Then
                                If Ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand neighbour's g face accepts couleur 2 or 4,
                                    ' and its value goes to chiffre4g rather than chiffre4b.
                                    If triangle41_2.Left + 30 = Ctrl3.Left And triangle41_2.Top = Ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_2.Top = triangle41_1.Top
                                            triangle41_2.Left = triangle41_1.Left
                                            triangle41_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next Ctrl3
                    Next g
                Next f
            End If

            ' The overlap check runs once more, now for the spot under the candidate.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each Ctrl4 In Panel1.Controls
                        If Ctrl4.Name = triangle4 Then
                            If Ctrl4.Enabled = False Then
                                If triangle41_2.Top = Ctrl4.Top And triangle41_2.Left = Ctrl4.Left And Ctrl4.Name <> "triangle41_2" Then
                                    triangle41_2.Enabled = True
                                    triangle41_2.Top = triangle41_1.Top
                                    triangle41_2.Left = triangle41_1.Left
                                    triangle41_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next Ctrl4
                Next i
            Next h

            ' Here the first row pairs the upper piece's b value chiffre2b with chiffre1h 1. The
            ' second row pairs chiffre3d with chiffre1g 1, and the third pairs chiffre4g with
            ' chiffre1d 5.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 4 under operation 2 gives "4 - 1", and under
                    ' operation 4 gives "4 : 1".
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' The third row uses this piece's d value 5, because the right-hand neighbour
                ' touches this piece's d side.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece is put back on triangle41_1's position. Enabled is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_2.Top = triangle41_1.Top
            triangle41_2.Left = triangle41_1.Left
        End If
        ' compteurtriangle counts placements and is shown in compteur. It rises only after a snap
        ' that passed every check, because every rejection above leaves through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
