' Handles the release of the triangle60_6 piece on the board in Panel1. It tries to snap the piece
' beside a placed piece and checks that the touching sides match. It then opens a calculseul form
' with one arithmetic row for each touching side. Placement is tried in a fixed order: first as
' the right-hand neighbour of a placed piece, then as its left-hand neighbour, then directly below
' it. Each successful anchor is followed by checks of the other two sides and by a check that no
' even-numbered placed piece already holds the spot, and any failed check sends the piece back to
' triangle60_1's position and ends the handler. Side colours and digits pass through the shared
' fields couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb, so each name must be set before
' couleur_triangle or chiffrage is called, and an accepted drop raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs on every mouse release over triangle60_6. It ends in one of two states: the piece is
    ''' snapped, disabled and shown in an open calculseul form, or it is moved back to
    ''' triangle60_1's coordinates. Every rejection inside the scans sets those coordinates and
    ''' exits at once, so the counter at the end only moves for accepted drops.
    ''' </summary>
    Private Sub triangle60_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_6.MouseUpEvent
        ' A right click swaps to triangle60_1, whose position is also the home spot every rejected
        ' drop returns to. The rest of the handler does not run after a right click.
        If 2 = e.button Then
            triangle60_6.Visible = False
            triangle60_1.Visible = True
            triangle60_1.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown. Any button other than 1 or 2 leaves it as
        ' it was, and the rest of the handler still runs.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine tr flags are not declared in this handler, so they keep their values between
        ' releases. Zeroing them here stops an earlier drop from routing this one into the wrong
        ' attempt or adding rows to its calculation.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        '*************parti gauche*********************
        chiffre1g = 2   ' chiffre fixe 1_2
        ' These three digits belong to this piece. chiffre1g is always paired with the neighbour
        ' on its left, chiffre1d with the neighbour on its right, and chiffre1h with the neighbour
        ' above.
        chiffre1d = 5   'chiffre fixe 1_4
        chiffre1h = 7   ' chiffre fixe 1_6

        ' First placement attempt puts the piece as the right-hand neighbour of a placed piece.
        ' Names are built as triangle{a}_{b} with a from 1 to 61 and b in 1, 3, 5, so only pieces
        ' with an odd second number can serve as the anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The whole control collection is walked for every generated name, so a name that
                ' has no control adds nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The height test only allows
                        ' snapping when the piece's Top is more than one triangle1_1 height above
                        ' socle1's Top. A lower drop matches nothing in any of the three attempts
                        ' and ends up at the home spot at the end.
                        If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d", and the trailing letter picks the
                            ' side. The name is left in couleur1 for couleur_triangle, and couleur
                            ' is read after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap target is 30 px right of the anchor at the same Top, with
                            ' 10 px of slack each way. For an anchor at Left 100, Top 200 the
                            ' target is Left 130. A drop at Left 137, Top 195 differs by 7 and -5,
                            ' so it is accepted and moved to exactly 130, 200.
                            If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And (triangle60_6.Left - (ctrl.Left + 30)) <= 10 And (triangle60_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's d side accepts colour codes 1 to 4. Any other value
                                ' in couleur is a mismatch and sends the piece home.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' The same side name goes to chiffrage through chiffre, and
                                    ' the anchor's digit is read back from chiffred into
                                    ' chiffre2d.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact coordinates are needed because the neighbour checks
                                    ' below compare Left and Top for strict equality. Disabling
                                    ' the piece is how the scans in this handler recognise a
                                    ' placed piece.
                                    triangle60_6.Top = ctrl.Top
                                    triangle60_6.Left = ctrl.Left + 30
                                    triangle60_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch returns the piece to triangle60_1's
                                    ' position and exits, so no form opens and the counter stays
                                    ' the same.
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        '********************************************2
        If trg1 = 1 Then
            ' Once anchored, the right side is checked. The right-hand neighbour is a placed odd
            ' piece on the same row whose Left is exactly 30 px greater.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is the one facing this piece, so that is
                                ' the side looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle60_6.Left + 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                    ' The g side accepts only codes 2 and 4. The piece was already
                                    ' snapped and disabled, so on a mismatch it is re-enabled as
                                    ' well as moved home before the exit.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g holds the right neighbour's digit, and trd1
                                        ' turns on the second row of the calculation.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next

            Next
        End If
        '*************************************3
        If trg1 = 1 Then
            ' The neighbour above is a placed odd piece at the same Left whose Top is exactly 53
            ' px smaller. Its b side must carry code 3 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b and trh1 feed the third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap check over the even-numbered pieces (suffix 2, 4, 6). If another placed one sits
        ' at exactly the same Top and Left, the spot is taken and the drop is undone. triangle60_6
        ' carries suffix 6 and is excluded by name, since once snapped and disabled it would match
        ' itself. This scan is not inside the trg1 test, so it runs even when nothing snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                ' The piece is re-enabled and sent home, and Exit Sub skips the
                                ' form and the counter.
                                triangle60_6.Enabled = True
                                triangle60_6.Top = triangle60_1.Top
                                triangle60_6.Left = triangle60_1.Left
                                triangle60_6.Enabled = True

                                Exit Sub
                            End If

                        End If

                    End If
                Next

            Next
        Next



        ' Builds the calculation for the right-hand placement, with one row for each found side.
        ' operation is not set in this handler and picks the sign: 1 is +, 2 is -, 3 is x, 4 is :.
        ' With any other value the numbers and signs of the used rows stay unset.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            If operation = 1 Then
                ' Row one pairs the anchor's d digit with this piece's chiffre1g.
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first so the difference is never negative.
                ' With chiffre1g = 2, chiffre2d = 1 shows "2 - 1" and chiffre2d = 6 shows "6 - 2".
                ' On a tie the Else branch shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g


                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds,
                ' and the two factors appear in random order. Randomize reseeds from the timer
                ' before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger digit first, so the dividend is never the smaller
                ' number.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g


                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row two exists only when a right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction on row two uses the same rule: the larger of chiffre3g and
                    ' chiffre1d comes first.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d


                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each multiplication row draws its own order, so two rows of one form can
                    ' differ.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d


                    Else

                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row three exists only when a neighbour above was found. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' The same larger-first rule applies to the third row.
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h


                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h


                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour are filled with "/" and their answer boxes are disabled, so
            ' only real pairs can be answered.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box also shows "/" and is disabled,
            ' leaving a single-row calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels beside the numbers get nombrechiffre
            ' followed by " x". m1 and m2 are always labelled, and m3 to m6 only for the rows that
            ' exist.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '**************************************braque******
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor now lies to the right of the piece, so its g side is
                                ' the facing one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 px left of the anchor. For an anchor at Left
                                ' 100, Top 200 the target is Left 70. A drop at Left 62, Top 208
                                ' differs by -8 and 8 and snaps to 70, 200.
                                If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And triangle60_6.Left - (ctrl.Left - 30) <= 10 And triangle60_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side accepts only codes 2 and 4, and a mismatch sends
                                    ' the piece home and exits.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_6.Top = ctrl.Top
                                        triangle60_6.Left = ctrl.Left - 30
                                        triangle60_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-hand placement, and
                                        ' nothing in this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            '********************************************2
            If trg2 = 1 Then
                ' With the anchor on the right, the other side neighbour is on the left. It is a
                ' placed odd piece on the same row exactly 30 px further left, checked on its d
                ' side with codes 1 to 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d and trd2 feed row two of the second form.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next

                Next
            End If
            '*************************************3
            If trg2 = 1 Then
                ' The neighbour above is checked the same way as in the first attempt, and its
                ' results go to chiffre4b and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If


            ' The overlap check is repeated here whether or not trg2 was set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next
            Next



            ' Second form: row one pairs the anchor's chiffre2g with chiffre1d, row two the left
            ' neighbour's chiffre3d with chiffre1g, and row three chiffre4b with chiffre1h. Signs
            ' and ordering follow the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger digit first; for example chiffre2g = 8 against chiffre1d = 5 shows "8
                    ' - 5".
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d


                    Else

                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The factors are shown in random order, decided by a 1-or-2 draw as before.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division keeps the larger digit first.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row two appears only if a left-hand neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g


                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g


                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only if a neighbour above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h


                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h


                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and disabled, and so is the total when both
                ' are missing.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Multiplier labels are added only for the rows in use.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' Third attempt, run only if neither side placement worked, puts the piece directly below
        ' a placed odd piece. Reaching here means no anchor had the drop within range of its right
        ' or left spot.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor at the same Left, with ±10
                                ' px each way. For an anchor at Top 200, Left 100, a drop at Top
                                ' 260, Left 96 gives 260 - 200 - 53 = 7 and -4, so it snaps to Top
                                ' 253, Left 100.
                                If triangle60_6.Top - ctrl.Top - 53 <= 10 And triangle60_6.Top - ctrl.Top - 53 >= -10 And triangle60_6.Left - ctrl.Left <= 10 And triangle60_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side, which faces down onto this piece, must
                                    ' carry code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle60_6.Top = ctrl.Top + 53
                                        triangle60_6.Left = ctrl.Left
                                        triangle60_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            '********************************************2
            If trg3 = 1 Then
                ' The left neighbour is a placed odd piece exactly 30 px further left on the same
                ' row, checked on its d side with codes 1 to 4. Its results go to chiffre3d and
                ' trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next

                Next
            End If
            '*************************************3
            If trg3 = 1 Then
                ' The right neighbour is exactly 30 px further right, checked on its g side with
                ' codes 2 or 4, and its results go to chiffre4g and trh3. The side above is the
                ' anchor itself here, so it is not searched again.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle60_6.Left + 30 = ctrl3.Left And triangle60_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The same overlap check as in the other two attempts undoes the drop if an
            ' even-numbered placed piece already holds the spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If
                    Next

                Next
            Next



            ' Third form: row one pairs the anchor's chiffre2b with chiffre1h, row two chiffre3d
            ' with chiffre1g, and row three chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger digit first; for example chiffre2b = 3 against chiffre1h = 7 shows "7
                    ' - 3".
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h


                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The factors are shown in random order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division puts the larger digit first, as subtraction does.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row two appears only with a left-hand neighbour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g


                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g


                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only with a right-hand neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d


                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d


                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled, and so is the total when both are unused.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' Multiplier labels are added for the rows in use.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If


        ' When no attempt snapped, the piece goes home, for example after a drop too close to
        ' socle1 or more than 10 px from every anchor spot. All three flags are then 0, so the
        ' counter below is skipped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle60_6.Top = triangle60_1.Top
            triangle60_6.Left = triangle60_1.Left


        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. A drop
        ' rejected after snapping has already exited, so it never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
