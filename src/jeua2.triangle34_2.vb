' Handles the release of the triangle34_2 piece on Panel1. It tries to snap the piece beside an
' odd-numbered triangle that has already been placed, and checks the couleur code of every edge
' that touches. It then opens a calculseul form with one arithmetic row for each edge that
' matched. Three placements are tried in turn, each only when the one before did not snap: to the
' right of a placed piece, to its left, then under a piece above it. Placed pieces are known by
' Enabled = False. Edge codes are read back from couleur after couleur_triangle, and edge numbers
' from chiffreg, chiffred or chiffreb after chiffrage. A code mismatch or an overlap sends the
' piece back to triangle34_1's position and ends the handler with no form and no count.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' On entry, the Top and Left of triangle34_2 are the release position. Every tolerance and
    ''' equality test below measures against those coordinates until a snap changes them.
    ''' </summary>
    Private Sub triangle34_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_2.MouseUpEvent
        ' The right button swaps in triangle34_3, and the handler leaves here. The drop checks below
        ' do not run.
        If e.button = 2 Then
            triangle34_2.Visible = False
            triangle34_3.Visible = True
            ' BringToFront keeps the swapped-in piece above the other controls in the same
            ' container.
            triangle34_3.BringToFront()
            Exit Sub
        End If
        ' A left-button release clears _mouseDown. Any other button value other than 2 falls
        ' through to the drop checks without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are fields, so they are cleared on every release; otherwise they would
        ' keep the result of an earlier drop. trg1, trg2 and trg3 record which placement snapped.
        ' The matching trd and trh flags record whether its second and third edges also matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0



        ' These are the numbers on this piece's own edges. g is paired with a neighbour's d edge,
        ' d with a neighbour's g edge, and h with a neighbour's b edge, in every placement below.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 8

        ' First placement: every odd-suffixed name is scanned (a from 1 to 61, b in 1, 3, 5). Each
        ' name is compared with every control in Panel1, so a name with no control is simply
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 5 give "triangle12_5".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a piece is disabled once it snaps.
                        ' The drop must also lie above socle1's top by more than triangle1_1's
                        ' height.
                        If ctrl.Enabled = False And triangle34_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle12_5" yields couleur1 = "coul12_5d", naming that piece's d
                            ' edge. couleur is read right after couleur_triangle runs on it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a window of 10 px either way around the slot 30 px right of
                            ' ctrl. Example: ctrl at Left 100, Top 200 and a drop at Left 137, Top
                            ' 195 give 137 - 130 = 7 and 195 - 200 = -5. Both are inside the
                            ' window, so the piece snaps.
                            If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left + 30) <= 10 And triangle34_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 is accepted on every edge in this handler. Each edge
                                ' letter also takes one other code: b takes 1, d takes 2, g takes
                                ' 3. Here a d edge needs 2 or 4.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and its result is read from
                                    ' chiffred. The value is copied into chiffre2d before later
                                    ' calls overwrite chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred


                                    ' Snapping places the piece exactly on ctrl's grid position.
                                    ' That is why the second- and third-edge tests below can use
                                    ' exact equality instead of a tolerance.
                                    triangle34_2.Top = ctrl.Top
                                    triangle34_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same mark the scans
                                    ' use to recognise placed neighbours.
                                    triangle34_2.Enabled = False

                                    ' The loops keep scanning after a snap, so later names are
                                    ' tested against the snapped position rather than the release
                                    ' point.
                                    trg1 = 1

                                Else
                                    ' On a mismatch the piece returns to triangle34_1's position
                                    ' and the handler ends. No form is opened and compteurtriangle
                                    ' is left unchanged.
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    Exit Sub


                                End If

                            End If
                        End If
                    End If
                Next


            Next b
        Next a

        ' Second edge of the first placement: the code looks for a placed piece exactly 30 px
        ' further right on the same Top, and reads its g edge.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This is the same Mid slicing with the g suffix, e.g.
                                ' "coul12_5g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Continuing the example: after snapping to Left 130, Top 200, the
                                ' right neighbour must sit at Left 160, Top 200 exactly.
                                If triangle34_2.Left + 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then

                                    ' A g edge accepts codes 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's chiffre1d in the
                                        ' form's second row.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch here also undoes the snap: the piece is moved
                                        ' back and re-enabled. The handler ends before any form or
                                        ' count, even though trg1 is already 1.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If

                    Next

                Next d
            Next c
        End If

        ' Third edge: the code looks for a placed piece 53 px higher at the same Left and reads
        ' its b edge. Example: a snap at Left 130, Top 200 needs the upper piece at Left 130, Top
        ' 147.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                    ' A b edge accepts codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third row.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next g
            Next f
        End If
        ' This overlap check scans even-suffixed names (2, 4, 6) and runs whether or not the first
        ' placement snapped. A placed even piece at exactly the same Top and Left sends this piece
        ' back. Its own name is excluded because, once snapped, it is disabled and would match
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                triangle34_2.Enabled = True
                                triangle34_2.Top = triangle34_1.Top
                                triangle34_2.Left = triangle34_1.Left
                                triangle34_2.Enabled = True


                                ' Leaving here also skips the later placements, the form and the
                                ' counter.
                                Exit Sub
                            Else

                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' A new calculseul form is created and shown for each successful first placement. Its rows
        ' are then filled from the shared edge numbers.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the sign: 1 is '+', 2 is '-', 3 is 'x', 4 is ':'. Row one pairs
            ' the left neighbour's chiffre2d with this piece's chiffre1g.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For '-', whichever value compares greater is written first. Example: chiffre2d =
                ' 5 and chiffre1g = 2 give 5 then 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else : calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"



            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. That picks at random which factor
                ' is written first. Example: Rnd = 0.7 gives 2.4, so mul = 2 and chiffre1g comes
                ' first.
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
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If


            ' Row two is filled only when the right neighbour matched. It pairs chiffre3g with
            ' chiffre1d, following the same four operation branches.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"


                ElseIf operation = 2 Then
                    ' Greater-first order, as in row one.
                    If chiffre3g > chiffre1d Then

                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"


                ElseIf operation = 3 Then
                    ' A fresh coin flip for this row, independent of row one's order.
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
                    ' Division again puts the greater of chiffre3g and chiffre1d first.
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

            ' Row three is filled only when the piece above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"


                ElseIf operation = 2 Then
                    ' Greater-first order for subtraction.
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    ' Random order for the product, as above.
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
                    ' Greater-first order for division.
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

            ' A row with no matched neighbour is filled with "/" and its result box is disabled,
            ' so only real edge pairs can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when row one is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x". m1 and
            ' m2 are always written. m3/m4 and m5/m6 follow the same trd1 and trh1 conditions as
            ' rows two and three.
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

        ' Second placement, tried only when the first did not snap: the code looks for a placed
        ' piece whose Left is 30 px right of the release point, and reads its g edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is a 10 px window around ctrl.Left - 30. Example: ctrl at
                                ' Left 160, Top 200 and a drop at Left 125, Top 204 give 125 - 130
                                ' = -5 and 4, so the piece snaps to Left 130, Top 200.
                                If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= -10 And triangle34_2.Left - (ctrl.Left - 30) <= 10 And triangle34_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge needs code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row one of this
                                        ' placement's form.
                                        chiffre2g = chiffreg


                                        triangle34_2.Top = ctrl.Top
                                        triangle34_2.Left = ctrl.Left - 30
                                        triangle34_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only here in this handler. Unlike the tr
                                        ' flags, it is not cleared at the start.
                                        gauche = 1

                                    Else
                                        ' A mismatch sends the piece back and ends the handler,
                                        ' with no form and no count.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next


                Next b
            Next a

            ' Second edge: the code looks for a placed piece exactly 30 px to the left on the same
            ' Top, and reads its d edge into chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then

                                        ' A d edge needs code 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' The piece is moved back and re-enabled, undoing the
                                            ' snap before the exit.
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next

                    Next d
                Next c
            End If

            ' Third edge: the code looks for the piece 53 px above at the same Left, and reads its
            ' b edge into chiffre4b. This is the same field the first placement uses.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                        ' A b edge needs code 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next g
                Next f
            End If
            ' This repeats the overlap check against placed even pieces, now at the possibly
            ' snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True


                                    Exit Sub
                                Else

                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' This is the form for the second placement. Row one pairs chiffre2g with chiffre1d,
            ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Greater-first order for subtraction.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else : calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"



                ElseIf operation = 3 Then
                    ' A random choice of which factor is written first.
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
                    ' Greater-first order for division.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"

                End If


                ' Row two is filled only when the left neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        ' The greater of chiffre3d and chiffre1g is written first.
                        If chiffre3d > chiffre1g Then

                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        ' A random order for this row's product.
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

                ' Row three is filled only when the piece above matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        ' Greater-first order, same as the other rows.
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
                        ' Division puts the greater of chiffre4b and chiffre1h first.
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

                ' Unmatched rows show "/" and cannot be answered.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                ' total is disabled when row one stands alone.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If


                ' The m labels follow the same rules as in the first placement's form.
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

        ' Third placement, only when neither earlier one snapped: the code looks for a placed
        ' piece directly above and pairs its b edge with this piece's h edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This is a 10 px window around ctrl.Top + 53 and ctrl.Left.
                                ' Example: ctrl at Left 130, Top 147 and a drop at Left 133, Top
                                ' 205 give 205 - 147 - 53 = 5 and 3, so the piece snaps to Left
                                ' 130, Top 200.
                                If triangle34_2.Top - ctrl.Top - 53 <= 10 And triangle34_2.Top - ctrl.Top - 53 >= -10 And triangle34_2.Left - ctrl.Left <= 10 And triangle34_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb


                                        ' Snapping one piece-height below ctrl lets the side
                                        ' neighbours below be found by exact equality.
                                        triangle34_2.Top = ctrl.Top + 53
                                        triangle34_2.Left = ctrl.Left
                                        triangle34_2.Enabled = False

                                        trg3 = 1


                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next


                Next b
            Next a

            ' Second edge: the code looks for a placed piece exactly 30 px to the left and reads
            ' its d edge into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then

                                        ' A d edge needs code 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If


                                End If
                            End If

                        Next

                    Next d
                Next c
            End If

            ' Third edge: the code looks for a placed piece exactly 30 px to the right and reads
            ' its g edge into chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_2.Left + 30 = ctrl3.Left And triangle34_2.Top = ctrl3.Top Then
                                        ' A g edge needs code 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next g
                Next f
            End If
            ' This is the same overlap check, run after the third placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True


                                    Exit Sub
                                Else

                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' This is the form for the third placement. Row one pairs chiffre2b with chiffre1h,
            ' row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Greater-first order for subtraction.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else : calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"



                ElseIf operation = 3 Then
                    ' A random factor order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    ' Greater-first order for division.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"

                End If


                ' Row two is filled only when the left neighbour matched.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"


                    ElseIf operation = 2 Then
                        ' The greater of chiffre3d and chiffre1g is written first.
                        If chiffre3d > chiffre1g Then

                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"

                    End If
                End If

                ' Row three is filled only when the right neighbour matched.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        ' The greater of chiffre4g and chiffre1d is written first.
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"

                    End If
                End If

                ' Unmatched rows show "/" and their result boxes are disabled.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False

                End If

                ' The m labels follow the same rules as in the other two forms.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement snapped and no check exited early, so the piece returns to triangle34_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_2.Top = triangle34_1.Top
            triangle34_2.Left = triangle34_1.Left
        End If


        ' This point is reached only when nothing exited early, so compteurtriangle counts
        ' successful snaps. compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
