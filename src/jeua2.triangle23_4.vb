' Handles the release of the draggable triangle23_4 piece on Panel1. It tries to lock the piece
' beside or below an already placed odd-numbered piece, checks the sides of that piece's other
' neighbours, and opens a calculseul form with one sum per matching side. Three placement cases
' are tried in order (right of a piece, left of a piece, below a piece), and each runs only when
' the earlier ones did not lock, so at most one form opens per release. Side acceptance goes
' through the shared couleur1 → couleur_triangle() → couleur fields, and side values go through
' chiffre → chiffrage() → chiffreg/chiffred/chiffreb. A rejected drop sends the piece back to
' triangle23_1's position and leaves at once, while an accepted one adds to compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle23_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_4.MouseUpEvent


        ' Button 2 swaps this control for triangle23_5 and brings that one to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle23_4.Visible = False
            triangle23_5.Visible = True
            triangle23_5.BringToFront()
            Exit Sub
        End If


        ' Only button 1 clears _mouseDown. Any other button except 2, which is handled above,
        ' still runs all the placement checks below with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags live outside this method, so they are reset on every release before being
        ' read. trgN means placement case N locked the piece, and trdN and trhN mean that case's
        ' second and third neighbour matched. Each case's form fills or blanks its rows from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's own sides and are used as the second operand
        ' of each sum. chiffre1g pairs with a neighbour's d value, chiffre1d with a g value and
        ' chiffre1h with a b value.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 3


        ' Case 1 builds the names triangle1_1 to triangle61_5 with odd second numbers (1, 3, 5)
        ' and matches each name against every control in Panel1. Each candidate therefore costs a
        ' full pass over the panel, 183 passes in all.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. A drop whose Top is not
                        ' above socle1.Top minus one piece height is never snapped by any case,
                        ' and it ends back at triangle23_1's position.
                        If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(..., 9, 12) drops the 8-character prefix "triangle" and keeps
                            ' the rest, so triangle5_3 gives "5_3" and couleur1 becomes
                            ' "coul5_3d". couleur_triangle() runs for every placed candidate
                            ' before the distance test, but couleur is only read when the drop is
                            ' in range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop snaps when both Top and Left are within 10 pixels of the
                            ' slot 30 pixels right of the candidate. Example: a candidate at Left
                            ' 100, Top 200 and a drop at Left 137, Top 193 give 137 − 130 = 7 and
                            ' 193 − 200 = −7. Both are within ±10, so the piece moves to Left 130,
                            ' Top 200.
                            If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left + 30) <= 10 And triangle23_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d side accepts this piece only for couleur 3 or
                                ' 4. Any other code rejects the drop outright, and Exit Sub ends
                                ' the scan, so no later candidate is tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage() gets the same "coul…d" name, and its result is
                                    ' read back from chiffred. It is kept in chiffre2d as the
                                    ' first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Copying the candidate's exact coordinates lets the neighbour
                                    ' checks below use plain equality instead of a tolerance.
                                    ' Disabling the piece marks it the same way placed candidates
                                    ' are recognised above.
                                    triangle23_4.Top = ctrl.Top
                                    triangle23_4.Left = ctrl.Left + 30
                                    triangle23_4.Enabled = False

                                    ' trg1 gates the two neighbour scans, the case 1 form and the
                                    ' counter. It also stops cases 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' The rejected piece returns to triangle23_1's spot and the
                                    ' handler stops. None of the later cases, the form or the
                                    ' counter run.
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the second side in case 1: with the piece locked, look for a placed odd piece
        ' exactly 30 pixels to its right on the same Top. That piece's g side must agree with this
        ' piece.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Equality works here because the piece now sits on coordinates
                                ' copied from a placed piece, so a neighbour on the same grid
                                ' lines up exactly. The g side accepts couleur 2 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle23_4.Left + 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's g value becomes the first operand
                                        ' of row 2, and trd1 enables that row in the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch after the snap, the placement is undone.
                                        ' The piece goes back to the start and is re-enabled,
                                        ' because the snap had disabled it. Exit Sub then skips
                                        ' the form and the counter.
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This is the third side in case 1: a placed odd piece exactly 53 pixels above, on the
        ' same Left, must offer couleur 1 or 4 on its b side. Its value goes to chiffre4b for row
        ' 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        ' A wrong b side undoes the whole placement the same way
                                        ' as a wrong g side, even when the right neighbour already
                                        ' matched.
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs after case 1 whatever its outcome. If a placed even-numbered
        ' piece (second number 2, 4 or 6) sits at exactly the same Top and Left, the drop is
        ' undone. The name test is needed because this loop also generates "triangle23_4" itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                triangle23_4.Enabled = True
                                triangle23_4.Top = triangle23_1.Top
                                triangle23_4.Left = triangle23_1.Left
                                triangle23_4.Enabled = True

                                ' The guard runs before the form is created, so a collision means
                                ' no calculseul form and no counter change.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This builds the case 1 form. Row 1 (chiffre1, signe1, chiffre2) is always filled. Rows 2
        ' and 3 are filled only when trd1 or trh1 matched, and are blanked with "/" further down
        ' otherwise. Show() comes first, so the texts are set on a form that is already visible.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the operator for every row: 1 adds, 2 subtracts, 3 multiplies, and 4
            ' divides, shown as ':'. For 1 the neighbour's value comes first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger value goes first. Example: chiffre2d = 5
                ' with chiffre1g = 8 gives "8 - 5", and chiffre2d = 9 gives "9 - 8". Equal values
                ' take the Else branch, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd() lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2. A 1 keeps the neighbour's value first and a 2 swaps them.
                ' Randomize() reseeds from the system timer before each draw.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's g value (chiffre3g) with this piece's chiffre1d.
            ' It uses the same operator and ordering rules as row 1.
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
                    ' This draw is independent of row 1's draw, so the two rows can come out in
                    ' different orders.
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

            ' Row 3 pairs the upper neighbour's b value (chiffre4b) with chiffre1h, again with the
            ' same rules.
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

            ' A row without a matching neighbour has its operands and answer box set to "/", and
            ' resultat2 is disabled so it cannot be typed into.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' Row 3 is blanked the same way when the upper neighbour was not matched.
            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False


            End If

            ' When only row 1 is in use, the total box is also blanked and disabled. A single
            ' matched extra row keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of a used row gets nombrechiffre
            ' followed by " x". For example, nombrechiffre 10 shows "10 x" beside each operand.
            ' Rows left as "/" get no prefix.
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



        ' Case 2 is tried only when case 1 did not lock. Its slot is 30 pixels left of a placed
        ' odd piece, so the candidate's g side (couleur 2 or 4) faces this piece.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Case 2 uses the same ±10 pixel box, around (candidate Left − 30,
                                ' candidate Top). Example: a candidate at Left 100, Top 200 and a
                                ' drop at Left 64, Top 208 give 64 − 70 = −6 and 208 − 200 = 8, so
                                ' the piece moves to Left 70, Top 200.
                                If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left - 30) <= 10 And triangle23_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The candidate's g value becomes row 1's first operand in
                                        ' this case.
                                        chiffre2g = chiffreg
                                        triangle23_4.Top = ctrl.Top
                                        triangle23_4.Left = ctrl.Left - 30
                                        triangle23_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here, and this method never sets it
                                        ' back to 0.
                                        gauche = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In case 2 the second neighbour is on the opposite side: an odd piece exactly 30
            ' pixels to the left. Its d side must be couleur 3 or 4, and its value goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' On a mismatch after the snap, the piece goes back to
                                            ' the start and is re-enabled, and the handler ends
                                            ' before any form opens.
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The upper neighbour check is the same as in case 1 and also writes chiffre4b, this
            ' time for row 3 of the case 2 form.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as after case 1, now applied to the case 2 position.
            ' It runs even when case 2 did not lock, and then only an exact coincidence triggers
            ' it.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                    triangle23_4.Enabled = True
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    triangle23_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This is the case 2 form. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The operator and ordering
            ' rules are the same as in case 1.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' mul is shared by every draw and is overwritten each time, so only its latest
                    ' value decides the order of the current row.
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
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"

                End If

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

                ' These blanking rules match case 1 but are driven by trd2 and trh2.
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

                ' total is disabled only when both extra rows are blank.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' These operand prefixes follow the same rule as in case 1, based on the case 2
                ' flags.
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

        ' Case 3 runs only when neither side case locked. Its slot is 53 pixels below a placed odd
        ' piece, and that piece's b side (couleur 1 or 4) supplies chiffre2b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The offset is tested after removing the 53 pixel step. Example:
                                ' a candidate at Top 200, Left 100 and a drop at Top 259, Left 96
                                ' give 259 − 200 − 53 = 6 and 96 − 100 = −4. Both are within ±10,
                                ' so the piece snaps to Top 253, Left 100.
                                If triangle23_4.Top - ctrl.Top - 53 <= 10 And triangle23_4.Top - ctrl.Top - 53 >= -10 And triangle23_4.Left - ctrl.Left <= 10 And triangle23_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle23_4.Top = ctrl.Top + 53
                                        triangle23_4.Left = ctrl.Left
                                        triangle23_4.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece below, its side neighbours are checked. First, an odd piece exactly
            ' 30 pixels to the left must offer couleur 3 or 4 on d, which gives chiffre3d for row
            ' 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Next, an odd piece exactly 30 pixels to the right must offer couleur 2 or 4 on g,
            ' which gives chiffre4g for row 3. Here trh3 flags this right neighbour, not an upper
            ' one as trh1 and trh2 do.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle23_4.Left + 30 = ctrl3.Left And triangle23_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap guard applies to the case 3 position. It is reached only when both
            ' earlier cases failed to lock.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                    triangle23_4.Enabled = True
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    triangle23_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This is the case 3 form. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"

                End If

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

                ' These blanking rules are driven by trd3 and trh3.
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

                ' These operand prefixes follow the same rule as in the other cases, based on the
                ' case 3 flags.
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


        ' No case locked the piece, which includes every drop below the socle line, so it returns
        ' to triangle23_1's position. Enabled is left alone because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_4.Top = triangle23_1.Top
            triangle23_4.Left = triangle23_1.Left

        End If

        ' Each accepted placement adds one to compteurtriangle and shows the new value in
        ' compteur, so 4 becomes 5. Drops that were rejected left through Exit Sub earlier and are
        ' not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
