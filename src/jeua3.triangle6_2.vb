' Handles the release of a mouse button over the draggable piece triangle6_2 on the Panel1 board.
' A right click swaps it for triangle6_3; any other release tries to snap it next to a piece that
' is already placed. Three placement cases are tried in order: dropped to the right of a placed
' piece, to the left of one, or below one. Each case scans controls named triangle<n>_<1|3|5> that
' are disabled, checks an edge colour code through couleur_triangle and reads an edge number
' through chiffrage. A matching case disables the piece, records which further neighbours touch it
' in the trg/trd/trh flags, and fills a new calculseul form with one number pair per touching
' edge, laid out according to the shared Operation value. A colour mismatch, or an overlap with a
' placed even-numbered piece, sends the piece back to triangle6_1's position and leaves early, so
' the move counter only grows on a completed placement.
Partial Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Left and right are tested as button codes 1 and 2. Any other code skips both tests and still
    ''' runs all of the placement logic below.
    ''' </summary>
    Private Sub triangle6_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_2.MouseUpEvent
        ' A right click only toggles the visible variant: triangle6_3 is shown and raised above
        ' the other controls, and no snapping, form or counting happens for this release.
        If e.button = 2 Then
            triangle6_2.Visible = False
            triangle6_3.Visible = True
            triangle6_3.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown to end the drag. The piece's current Top and Left are
        ' then the drop position that every check below works from.
        If (e.button = 1) Then
            _mouseDown = False
        End If


        ' These nine class-level flags must be zeroed on every release. Each case below tests them
        ' to decide whether it runs and which rows of the calculation form get filled, so values
        ' left from a previous drop would open the wrong case or rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers. As the form-filling code shows, chiffre1g pairs
        ' with a left neighbour's d edge, chiffre1d with a right neighbour's g edge, and chiffre1h
        ' with the b edge of the piece above.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 8

        ' First case: the piece is dropped to the right of a placed piece. A name is built for
        ' every n from 1 to 61 with suffixes 1, 3 and 5, and Panel1.Controls is scanned once per
        ' name, giving 183 full scans. Names that match no control are simply passed over.
        For a = 1 To 61
            ' Only odd suffixes are scanned as neighbours. Even suffixes are used only by the
            ' overlap guard further down.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. Snapping is allowed only
                        ' while the piece's Top is above socle1.Top minus one triangle1_1 height.
                        ' A lower drop matches nothing here and ends up sent back by the final
                        ' no-match step, unless an overlap exit happens first.
                        If ctrl.Enabled = False And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 strips the 8-character "triangle" prefix, so
                            ' triangle12_3 gives couleur1 = "coul12_3d"; the length 12 just takes
                            ' the rest of the name. Because the code tests couleur right after
                            ' this call, couleur_triangle must leave the colour of the named edge
                            ' in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a tolerance window of ±10 pixels on both axes around the
                            ' point 30 pixels right of ctrl at the same Top. For example, ctrl at
                            ' Left 100, Top 200 accepts a drop with Left 120–140 and Top 190–210.
                            If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left + 30) <= 10 And triangle6_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' For this side, only colour codes 1 and 4 on the placed piece's d
                                ' edge are accepted. Any other code inside the window rejects the
                                ' drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same name as the colour lookup, and the
                                    ' code then reads chiffred, so that call leaves the d-edge
                                    ' number there. It is copied into chiffre2d before later
                                    ' lookups can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact offset (same Top, Left + 30). The
                                    ' neighbour checks that follow can then use exact equality
                                    ' instead of a tolerance. Disabling the piece marks it as
                                    ' placed for the scans made when other pieces are dropped.
                                    triangle6_2.Top = ctrl.Top
                                    triangle6_2.Left = ctrl.Left + 30
                                    triangle6_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejection sends the piece back to triangle6_1's position
                                    ' and leaves without opening a form or touching the counter.
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour in this case: a placed odd-numbered piece exactly 30 pixels to the
        ' right at the same Top, whose g edge must be colour 3 or 4. If there is no such piece,
        ' trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' This scan has no socle1 height limit, because the piece has already
                            ' been snapped into a valid spot.
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This is an exact match only. After a snap to Left 130, Top 200,
                                ' a neighbour counts only if it sits at exactly Left 160, Top 200.
                                If ((triangle6_2.Left + 30) = ctrl2.Left And triangle6_2.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Here the piece was already disabled by the snap. A
                                        ' mismatch therefore re-enables it as well as moving it
                                        ' back, which leaves it draggable again.
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third neighbour: a placed odd-numbered piece 53 pixels higher at the same Left, whose b
        ' edge must be colour 2 or 4. Its number goes to chiffre4b and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, a piece snapped at Top 253, Left 130 matches a
                                ' piece above it at exactly Top 200, Left 130.
                                If ((triangle6_2.Top - 53) = ctrl3.Top And triangle6_2.Left = ctrl3.Left) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        triangle6_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        ' Overlap guard: any disabled control named triangle<n>_2, _4 or _6 at exactly the same
        ' position undoes the drop. The name test is needed because triangle6_2 is itself in this
        ' set of names and, once snapped, is disabled at its own position. This guard runs
        ' whatever the value of trg1.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                ' Enabled is restored along with the position so the piece can be
                                ' dragged again. Leaving here skips the form and the counter even
                                ' if a snap was recorded.
                                triangle6_2.Enabled = True
                                triangle6_2.Top = triangle6_1.Top
                                triangle6_2.Left = triangle6_1.Left
                                triangle6_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' A form is opened only when this case snapped. A fresh calculseul instance is created
        ' each time, so every successful placement opens its own window.
        If trg1 = 1 Then

            Dim calcultriangle = New calculseul()


            calcultriangle.Show()


            ' Row 1 pairs the left neighbour's chiffre2d with this piece's chiffre1g. Addition
            ' keeps that fixed order.
            If Operation = 1 Then '1 addition

                calcultriangle.chiffre1.Text = chiffre2d
                calcultriangle.chiffre2.Text = chiffre1g
                calcultriangle.signe1.Text = "+"
            ElseIf Operation = 2 Then '2 soustraction
                ' Subtraction puts the value that compares larger first. For example, chiffre2d =
                ' 3 and chiffre1g = 5 give 5 - 3. A tie takes the Else branch, which shows the
                ' same two values either way.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If
                calcultriangle.signe1.Text = "-"
            ElseIf Operation = 3 Then '3 multiplication
                ' Randomize reseeds Rnd from the system timer. Because Rnd is in [0, 1), Int(2 *
                ' Rnd() + 1) yields 1 or 2 with even odds, which picks which factor is shown
                ' first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If

                calcultriangle.signe1.Text = "x"
            ElseIf Operation = 4 Then  '4 division
                ' Division orders the pair larger first, the same way subtraction does.
                If chiffre2d > chiffre1g Then
                    calcultriangle.chiffre1.Text = chiffre2d
                    calcultriangle.chiffre2.Text = chiffre1g
                Else
                    calcultriangle.chiffre1.Text = chiffre1g
                    calcultriangle.chiffre2.Text = chiffre2d
                End If

                calcultriangle.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour was found. It pairs that neighbour's
            ' chiffre3g with chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If Operation = 1 Then '1 addition

                    calcultriangle.chiffre3.Text = chiffre3g
                    calcultriangle.chiffre4.Text = chiffre1d
                    calcultriangle.signe2.Text = "+"
                ElseIf Operation = 2 Then '2 soustraction
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If

                    calcultriangle.signe2.Text = "-"
                ElseIf Operation = 3 Then '3 multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If

                    calcultriangle.signe2.Text = "x"
                ElseIf Operation = 4 Then ' division
                    If chiffre3g > chiffre1d Then
                        calcultriangle.chiffre3.Text = chiffre3g
                        calcultriangle.chiffre4.Text = chiffre1d
                    Else
                        calcultriangle.chiffre3.Text = chiffre1d
                        calcultriangle.chiffre4.Text = chiffre3g
                    End If

                    calcultriangle.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the above neighbour's chiffre4b with chiffre1h, again only when that
            ' neighbour was found.
            If trh1 = 1 Then
                If Operation = 1 Then '1 addition

                    calcultriangle.chiffre5.Text = chiffre4b
                    calcultriangle.chiffre6.Text = chiffre1h
                    calcultriangle.signe3.Text = "+"
                ElseIf Operation = 2 Then '2 soustraction
                    If chiffre4b > chiffre1h Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b
                    End If

                    calcultriangle.signe3.Text = "-"
                ElseIf Operation = 3 Then '3 multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b
                    End If

                    calcultriangle.signe3.Text = "x"
                ElseIf Operation = 4 Then '4 division
                    If chiffre4b > chiffre1h Then
                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                    Else
                        calcultriangle.chiffre5.Text = chiffre1h
                        calcultriangle.chiffre6.Text = chiffre4b
                    End If

                    calcultriangle.signe3.Text = ":"
                End If

            End If

            ' Rows without a neighbour are marked "/" and their result boxes disabled, so the form
            ' only takes answers for edges that actually touch.
            If trd1 = 0 Then
                calcultriangle.chiffre3.Text = "/"
                calcultriangle.chiffre4.Text = "/"
                calcultriangle.resultat2.Text = "/"
                calcultriangle.resultat2.Enabled = False

            End If
            ' Row 3 is blanked the same way when no piece was found above.
            If trh1 = 0 Then
                calcultriangle.chiffre5.Text = "/"
                calcultriangle.chiffre6.Text = "/"
                calcultriangle.resultat3.Text = "/"
                calcultriangle.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcultriangle.total.Text = "/"
                calcultriangle.total.Enabled = False

            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x". Labels of rows marked "/" are left as they are.
            If chiffremultiple = 1 Then
                calcultriangle.m1.Text = nombrechiffre & " x"
                calcultriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultriangle.m3.Text = nombrechiffre & " x"
                    calcultriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultriangle.m5.Text = nombrechiffre & " x"
                    calcultriangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second case, tried only if the first did not snap: the piece is dropped to the left of a
        ' placed piece. It repeats the first case with mirrored offsets and edges.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then


                                ' The lookup suffix switches to g, because the placed piece now
                                ' sits to the right and its g edge faces this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is now centred 30 pixels left of ctrl. For example,
                                ' ctrl at Left 100, Top 200 accepts Left 60–80, Top 190–210, and
                                ' the snap sets Left 70.
                                If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left - 30) <= 10 And triangle6_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 3 or 4 is required on the g edge, matching the rule
                                    ' the first case applies to a right neighbour.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_2.Top = ctrl.Top
                                        triangle6_2.Left = ctrl.Left - 30
                                        triangle6_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The other horizontal neighbour is now exactly 30 pixels to the left. Its d edge must
            ' be colour 1 or 4, and it feeds chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top)) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The above-neighbour check is the same as in the first case and again writes
            ' chiffre4b, with trh2 as its flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle6_2.Top - 53 = ctrl3.Top And triangle6_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard again, run only when the first case did not snap. It still runs
            ' when this case found nothing as well.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                    triangle6_2.Enabled = True
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Rows are filled as in the first case, with this case's pairs: (chiffre2g,
            ' chiffre1d), (chiffre3d, chiffre1g) and (chiffre4b, chiffre1h).
            If trg2 = 1 Then
                Dim calcultriangle = New calculseul()


                calcultriangle.Show()
                If Operation = 1 Then '1 addition

                    calcultriangle.chiffre1.Text = chiffre2g
                    calcultriangle.chiffre2.Text = chiffre1d
                    calcultriangle.signe1.Text = "+"
                ElseIf Operation = 2 Then '2 soustraction
                    ' Larger-first ordering for subtraction. For example, chiffre2g = 9 and
                    ' chiffre1d = 8 give 9 - 8, while 6 and 8 give 8 - 6.
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If

                    calcultriangle.signe1.Text = "-"
                ElseIf Operation = 3 Then '3 multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If

                    calcultriangle.signe1.Text = "x"
                ElseIf Operation = 4 Then  '4 division
                    If chiffre2g > chiffre1d Then
                        calcultriangle.chiffre1.Text = chiffre2g
                        calcultriangle.chiffre2.Text = chiffre1d
                    Else
                        calcultriangle.chiffre1.Text = chiffre1d
                        calcultriangle.chiffre2.Text = chiffre2g
                    End If

                    calcultriangle.signe1.Text = ":"
                End If
                ' Row 2 here holds the left neighbour's number against chiffre1g.
                If trd2 = 1 Then
                    If Operation = 1 Then '1 addition

                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"
                    ElseIf Operation = 2 Then '2 soustraction
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = "-"
                    ElseIf Operation = 3 Then '3 multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = "x"
                    ElseIf Operation = 4 Then '4 division
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If Operation = 1 Then '1 addition

                        calcultriangle.chiffre5.Text = chiffre4b
                        calcultriangle.chiffre6.Text = chiffre1h
                        calcultriangle.signe3.Text = "+"
                    ElseIf Operation = 2 Then '2 soustraction
                        If chiffre4b > chiffre1h Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h
                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b
                        End If

                        calcultriangle.signe3.Text = "-"
                    ElseIf Operation = 3 Then '3 multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h
                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b
                        End If

                        calcultriangle.signe3.Text = "x"
                    ElseIf Operation = 4 Then '4 division
                        If chiffre4b > chiffre1h Then
                            calcultriangle.chiffre5.Text = chiffre4b
                            calcultriangle.chiffre6.Text = chiffre1h
                        Else
                            calcultriangle.chiffre5.Text = chiffre1h
                            calcultriangle.chiffre6.Text = chiffre4b
                        End If

                        calcultriangle.signe3.Text = ":"
                    End If

                End If

                ' Rows 2 and 3 are blanked and their result boxes disabled when their neighbour is
                ' missing, just as in the first case.
                If trd2 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third case, tried only if neither horizontal case snapped: the piece is dropped directly
        ' under a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then


                                ' Suffix b is looked up, the same edge the above-neighbour checks
                                ' of the first two cases read.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is ±10 pixels around ctrl.Top + 53 at the same Left.
                                ' For example, ctrl at Top 100, Left 40 accepts Top 143–163 and
                                ' Left 30–50, and the snap sets Top 153, Left 40.
                                If (triangle6_2.Top - ctrl.Top - 53 <= 10 And triangle6_2.Top - ctrl.Top - 53 >= -10 And triangle6_2.Left - ctrl.Left <= 10 And triangle6_2.Left - ctrl.Left >= -10) Then
                                    ' The b edge must be colour 2 or 4, the same rule the other
                                    ' cases apply to the piece above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_2.Top = ctrl.Top + 53
                                        triangle6_2.Left = ctrl.Left

                                        triangle6_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.Top
                                        triangle6_2.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next


            ' Left neighbour at exactly Left - 30, whose d edge must be colour 1 or 4. It feeds
            ' chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour at exactly Left + 30, whose g edge must be colour 3 or 4. Its number
            ' goes to chiffre4g and, unlike the other cases, it appears in row 3 through trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle6_2.Left + 30 = ctrl3.Left And triangle6_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle6_2.Top = triangle6_1.Top
                                            triangle6_2.Left = triangle6_1.Left
                                            triangle6_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard a third time, run only when neither horizontal case snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                    triangle6_2.Enabled = True
                                    triangle6_2.Top = triangle6_1.Top
                                    triangle6_2.Left = triangle6_1.Left
                                    triangle6_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row pairs for this case are (chiffre2b, chiffre1h), (chiffre3d, chiffre1g) and
            ' (chiffre4g, chiffre1d).
            If trg3 = 1 Then
                Dim calcultriangle = New calculseul()


                calcultriangle.Show()
                If Operation = 1 Then '1 addition

                    calcultriangle.chiffre1.Text = chiffre2b
                    calcultriangle.chiffre2.Text = chiffre1h
                    calcultriangle.signe1.Text = "+"
                ElseIf Operation = 2 Then '2 soustraction
                    If chiffre2b > chiffre1h Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h
                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b
                    End If

                    calcultriangle.signe1.Text = "-"
                ElseIf Operation = 3 Then '3 multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h
                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b
                    End If

                    calcultriangle.signe1.Text = "x"
                ElseIf Operation = 4 Then  '4 division
                    If chiffre2b > chiffre1h Then
                        calcultriangle.chiffre1.Text = chiffre2b
                        calcultriangle.chiffre2.Text = chiffre1h
                    Else
                        calcultriangle.chiffre1.Text = chiffre1h
                        calcultriangle.chiffre2.Text = chiffre2b
                    End If

                    calcultriangle.signe1.Text = ":"
                End If
                ' Row 2 holds the left neighbour's chiffre3d against chiffre1g, following the same
                ' ordering rules.
                If trd3 = 1 Then
                    If Operation = 1 Then '1 addition

                        calcultriangle.chiffre3.Text = chiffre3d
                        calcultriangle.chiffre4.Text = chiffre1g
                        calcultriangle.signe2.Text = "+"
                    ElseIf Operation = 2 Then '2 soustraction
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = "-"
                    ElseIf Operation = 3 Then '3 multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = "x"
                    ElseIf Operation = 4 Then '4 division
                        If chiffre3d > chiffre1g Then
                            calcultriangle.chiffre3.Text = chiffre3d
                            calcultriangle.chiffre4.Text = chiffre1g
                        Else
                            calcultriangle.chiffre3.Text = chiffre1g
                            calcultriangle.chiffre4.Text = chiffre3d
                        End If

                        calcultriangle.signe2.Text = ":"

                    End If
                End If
                ' Row 3 holds the right neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If Operation = 1 Then '1 addition

                        calcultriangle.chiffre5.Text = chiffre4g
                        calcultriangle.chiffre6.Text = chiffre1d
                        calcultriangle.signe3.Text = "+"
                    ElseIf Operation = 2 Then '2 soustraction
                        If chiffre4g > chiffre1d Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d
                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g
                        End If

                        calcultriangle.signe3.Text = "-"
                    ElseIf Operation = 3 Then '3 multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d
                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g
                        End If

                        calcultriangle.signe3.Text = "x"
                    ElseIf Operation = 4 Then '4 division
                        If chiffre4g > chiffre1d Then
                            calcultriangle.chiffre5.Text = chiffre4g
                            calcultriangle.chiffre6.Text = chiffre1d
                        Else
                            calcultriangle.chiffre5.Text = chiffre1d
                            calcultriangle.chiffre6.Text = chiffre4g
                        End If

                        calcultriangle.signe3.Text = ":"
                    End If

                End If

                ' Missing neighbours are blanked with "/" and their result boxes disabled, exactly
                ' as in the other two cases.
                If trd3 = 0 Then
                    calcultriangle.chiffre3.Text = "/"
                    calcultriangle.chiffre4.Text = "/"
                    calcultriangle.resultat2.Text = "/"
                    calcultriangle.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcultriangle.chiffre5.Text = "/"
                    calcultriangle.chiffre6.Text = "/"
                    calcultriangle.resultat3.Text = "/"
                    calcultriangle.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcultriangle.total.Text = "/"
                    calcultriangle.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calcultriangle.m1.Text = nombrechiffre & " x"
                    calcultriangle.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultriangle.m3.Text = nombrechiffre & " x"
                        calcultriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultriangle.m5.Text = nombrechiffre & " x"
                        calcultriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No case snapped, for example after a drop below the socle1 limit or outside every
        ' tolerance window, so the piece returns to triangle6_1's position. It was not disabled on
        ' this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_2.Top = triangle6_1.Top
            triangle6_2.Left = triangle6_1.Left
        End If



        ' Reaching this point with a snap means every neighbour and overlap check passed, because
        ' rejected drops left earlier through Exit Sub. compteurtriangle therefore counts
        ' completed placements and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
