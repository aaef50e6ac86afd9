' Handles the drop of the draggable triangle14_4 piece on the Panel1 board. The drop tries, in
' order, to snap the piece beside, then to the left of, then below a triangle already placed
' there. Each placement is checked against the colour of the touching sides of the placed
' triangles, which couleur_triangle reads from the name in couleur1 and returns in couleur. The
' numbers on matching sides are read through chiffrage and paired with the piece's own numbers.
' When the piece snaps, a new calculseul form opens showing one to three operations built from
' those pairs, and the shared compteurtriangle counter goes up; otherwise the piece returns to
' triangle14_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' There are three placement attempts, in order: right of a placed triangle (trg1), left of one
    ''' (trg2), and below one (trg3). Each later attempt runs only when the earlier ones did not
    ''' snap. Every reject path uses Exit Sub, so a rejected drop never reaches the form-opening and
    ''' counting code at the end.
    ''' </summary>
    Private Sub triangle14_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_4.MouseUpEvent

        ' Button 2 swaps this piece for triangle14_5. The handler leaves here, so the placement
        ' checks below do not run.
        If e.button = 2 Then
            triangle14_4.Visible = False
            triangle14_5.Visible = True

            ' BringToFront puts the swapped-in piece on top of the panel's other controls.
            triangle14_5.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears the shared _mouseDown flag; other buttons, apart from button
        ' 2, leave it as it was and still go through the placement checks.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tgN flags record that attempt N snapped the piece; tdN and thN record that a second
        ' or third neighbour matched. All must start at zero, or values from an earlier drop would
        ' skip attempts, open the calculation form or fill rows that have no neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own numbers on its g, d and h sides. Each is paired with the
        ' number on the touching side of a neighbour when the operations are built.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 9

        ' Only odd-numbered triangles (suffix 1, 3 or 5) are tried as anchors; for example a=3,
        ' b=5 gives "triangle3_5". The inner For Each searches Panel1 for the control with that
        ' name, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls


                    If ctrl.Name = triangle Then


                        ' Enabled = False is how a triangle is marked as placed on the board. The
                        ' height test only allows snapping while the piece's Top is more than one
                        ' triangle height above socle1's Top.
                        If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is eight characters, so Mid from position 9 takes the
                            ' suffix. For example, "triangle3_5" gives "3_5", and couleur1 becomes
                            ' "coul3_5d", which names the d side of that triangle.
                            ' couleur_triangle then sets couleur from that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The target slot is 30 px right of the anchor on the same row, with
                            ' ±10 px tolerance on both axes. For example, an anchor at Left 100,
                            ' Top 200 and the piece at Left 135, Top 195 give differences of 5 and
                            ' −5, so it matches.
                            If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 _
                                    And triangle14_4.Left - (ctrl.Left + 30) <= 10 And triangle14_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' The d side accepts colour 3 or 4. The g side elsewhere accepts 1
                                ' or 4 and the b side 2 or 4, so colour 4 passes on every side.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the name in chiffre and sets chiffred. The
                                    ' value is copied to chiffre2d at once because later chiffrage
                                    ' calls for other sides overwrite the shared results.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap sets exact coordinates. The neighbour tests that
                                    ' follow compare positions with strict equality, so they only
                                    ' work after this alignment.
                                    triangle14_4.Top = ctrl.Top
                                    triangle14_4.Left = ctrl.Left + 30


                                    ' Disabling the piece marks it as placed, so later scans for
                                    ' this or other pieces treat it as part of the board. The
                                    ' reject paths below re-enable it.
                                    triangle14_4.Enabled = False


                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle14_1's
                                    ' position and leaves at once. The left and below attempts are
                                    ' not tried, and Enabled is untouched because the piece was
                                    ' not yet disabled.
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The second neighbour is a placed triangle exactly 30 px to the right on the same row.
        ' Its g side touches the piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle14_4.Left + 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then

                                    ' On a match, the neighbour's g number is kept in chiffre3g
                                    ' for the second row and trd1 is set. A mismatch undoes the
                                    ' whole placement.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Undoing after the snap also re-enables the piece, so it
                                        ' can be dragged again. Leaving here skips the form and
                                        ' the counter, and trg1 stays 1 only until the next drop
                                        ' resets it.
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The third neighbour is a placed triangle exactly 53 px higher with the same Left. Its b
        ' side is compared against colour 2 or 4, and its number goes to chiffre4b for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check scans even-numbered triangles (suffix 2, 4 or 6) that are placed at
        ' exactly the piece's position. The piece's own name is even-numbered, so it is excluded
        ' by name. The check also runs when nothing snapped, and a hit then exits before the left
        ' and below attempts.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left _
                                    And ctrl4.Name <> "triangle14_4" Then

                                ' An overlap sends the piece home and re-enables it, cancelling
                                ' any snap made above.
                                triangle14_4.Enabled = True
                                triangle14_4.Top = triangle14_1.Top
                                triangle14_4.Left = triangle14_1.Left
                                triangle14_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful attempt creates a new calculseul form, shows it, enables Timer2 and sets
        ' valide to 1 before filling the operand boxes.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1

            ' Operation 1 is addition. Row 1 pairs the anchor's d number (chiffre2d) with the
            ' piece's g number (chiffre1g), the two sides that touch.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, the operand that compares greater with > goes first. For
                ' example, chiffre2d 4 and chiffre1g 6 give "6 - 4". On a tie the else branch puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator. Rnd is in [0,1), so Int(2*Rnd()+1) is 1 or 2;
                ' for example, Rnd 0.7 gives Int(2.4) = 2, which shows the two factors in swapped
                ' order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 exists only when the right-hand neighbour matched. It pairs that neighbour's g
            ' number (chiffre3g) with the piece's d number (chiffre1d), using the same
            ' per-operation rules as row 1.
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
                    mul = Int((2 * Rnd()) + 1)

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



            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with the piece's h number
            ' (chiffre1h).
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
                    mul = Int((2 * Rnd()) + 1)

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


            ' A row without a matched neighbour shows "/" in its operands and result. Its result
            ' box is disabled, so no answer can be entered there.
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


            ' When only row 1 is filled, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled operand gets a prefix label of nombrechiffre
            ' followed by " x". Rows 2 and 3 are labelled only when their neighbours matched, so
            ' "/" rows stay unlabelled.
            If chiffremultiple = 1 Then

                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If


                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second attempt runs only if no right-hand snap happened. The slot is 30 px left of
        ' an anchor, so the anchor's g side touches the piece's d side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance is the same ±10 px as before, around ctrl.Left −
                                ' 30. For example, an anchor at Left 100 and the piece at Left 65
                                ' differ by −5, so it matches.
                                If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 _
                                        And triangle14_4.Left - (ctrl.Left - 30) <= 10 And triangle14_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number goes to chiffre2g, which row 1 of
                                        ' this attempt pairs with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle14_4.Top = ctrl.Top
                                        triangle14_4.Left = ctrl.Left - 30


                                        triangle14_4.Enabled = False


                                        trg2 = 1

                                        ' gauche is set to 1 only in this left-hand attempt and is
                                        ' not reset by this handler.
                                        gauche = 1


                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The next neighbour is 30 px further left on the same row. Its d side, which faces
            ' the piece's g side, must be colour 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' A mismatch here undoes the left snap: the piece
                                            ' returns home, is re-enabled and the handler exits.
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The upper-neighbour test is the same as in the first attempt, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check against placed even-numbered triangles, now for the left-hand
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left _
                                        And ctrl4.Name <> "triangle14_4" Then

                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4b with chiffre1h. Each row uses the same per-operation rules.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The operand that compares greater goes first for subtraction; for example,
                    ' chiffre2g 9 and chiffre1d 6 give "9 - 6".
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Multiplication order is random again, so the two factors may appear swapped.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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


                ' Row 2 is filled only when the left neighbour's d side matched (trd2).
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
                        mul = Int((2 * Rnd()) + 1)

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


                ' Row 3 is filled only when the upper neighbour matched (trh2).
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
                        mul = Int((2 * Rnd()) + 1)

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


                ' Missing rows are shown as "/" and their result boxes are disabled, as in the
                ' first attempt.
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


                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If


                ' The nombrechiffre labels are applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The third attempt runs only if neither side snap happened. The slot is 53 px below an
        ' anchor with the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's b side is tested because it is the one facing the
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The ±10 px tolerance is measured after removing the 53 px
                                ' offset. For example, an anchor at Top 100 and the piece at Top
                                ' 160 give 160 − 100 − 53 = 7, so it matches.
                                If triangle14_4.Top - ctrl.Top - 53 <= 10 And triangle14_4.Top - ctrl.Top - 53 >= -10 _
                                        And triangle14_4.Left - ctrl.Left <= 10 And triangle14_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb


                                        ' The piece snaps exactly 53 px below the anchor, matching
                                        ' the vertical offset used by the upper-neighbour tests.
                                        triangle14_4.Top = ctrl.Top + 53
                                        triangle14_4.Left = ctrl.Left


                                        triangle14_4.Enabled = False


                                        trg3 = 1

                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next


            ' With the piece below, the left neighbour (30 px left, same Top) must show colour 3
            ' or 4 on its d side. Its number fills row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right neighbour (30 px right, same Top) must show colour 1 or 4 on its g side.
            ' Its number goes to chiffre4g and fills row 3 through trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_4.Left + 30 = ctrl3.Left And triangle14_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' As in the other attempts, a mismatch sends the piece
                                            ' home re-enabled and exits.
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check against placed even-numbered triangles, for the position below.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left _
                                        And ctrl4.Name <> "triangle14_4" Then

                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the anchor's b number (chiffre2b) with the piece's h number (chiffre1h).
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For subtraction, the operand that compares greater goes first; on a tie
                    ' chiffre1h leads.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Multiplication order is random again, so the two factors may appear swapped.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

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


                ' Row 2 pairs the left neighbour's d number (chiffre3d) with the piece's g number
                ' (chiffre1g).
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
                        mul = Int((2 * Rnd()) + 1)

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


                ' Row 3 pairs the right neighbour's g number (chiffre4g) with the piece's d number
                ' (chiffre1d).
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Rows with no matched neighbour get "/" and disabled result boxes.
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


                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If


                ' The nombrechiffre labels are applied only to rows that were filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' When no attempt snapped, the piece returns to triangle14_1's position. Its Enabled state
        ' is left as it was, since none of the snap paths ran.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_4.Top = triangle14_1.Top
            triangle14_4.Left = triangle14_1.Left
        End If


        ' Any successful snap adds one to compteurtriangle and shows it in compteur. Reject paths
        ' exit earlier, so only accepted drops are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
