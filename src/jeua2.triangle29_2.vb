' Handles the mouse release of the triangle29_2 piece on Panel1: it tries to attach the piece to a
' piece already placed, then opens a calculation form built from the numbers on each pair of
' touching edges. A placed piece is recognised by being disabled. Pieces with an odd second index
' are tried in a fixed order: first with triangle29_2 to their right, then to their left, then
' below them. Each attempt snaps within a 10 pixel tolerance and only if the couleur value read
' for the touching edge is accepted. After a snap, further neighbours are found by exact position,
' and a placed even-index piece on the same spot cancels the drop. One calculseul form is then
' filled per snap according to operation. Any refusal puts the piece back on triangle29_1's
' position and ends the handler, while a successful snap raises compteurtriangle; the tr flags and
' chiffre values are shared fields set along this path.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle29_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_2.MouseUpEvent
        ' Button 2 hides this piece and brings triangle29_3 to the front in its place. The handler
        ' leaves here, so the placement checks below do not run on the now hidden triangle29_2.
        If e.button = 2 Then
            triangle29_2.Visible = False
            triangle29_3.Visible = True
            triangle29_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag; a release with any button other than 2 still goes on
        ' to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' Every release starts with all nine flags at 0: trg1, trd1 and trh1 belong to the
        ' right-of attempt, trg2, trd2 and trh2 to the left-of attempt, and trg3, trd3 and trh3 to
        ' the below attempt. The g flag marks the snap; the other two mark extra neighbours found
        ' after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three numbers. Each row of the form pairs one of them with a neighbour's
        ' number: chiffre1g for a neighbour on the left, chiffre1d for one on the right and
        ' chiffre1h for one above.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 7
        ' First attempt: scan names triangle1_1 to triangle61_5 with odd second index only, 183
        ' names, each compared with every control in Panel1. The scan looks for a placed piece
        ' that triangle29_2 was dropped just to the right of.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A control counts only when disabled, the mark set on a snapped piece, and
                    ' only while triangle29_2 is higher than socle1 by more than one triangle1_1
                    ' height. For example, with socle1.Top = 400 and a height of 53, the piece's
                    ' Top must be under 347.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then

                        ' Mid from position 9 drops the eight letters of "triangle" and keeps the
                        ' rest, so triangle12_3 gives coul12_3d. The 12 length covers any suffix
                        ' up to 61_5, and the d suffix picks the edge met when triangle29_2 sits
                        ' at ctrl.Left + 30.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"


                        ' couleur1 is set just before each call to couleur_triangle and couleur is
                        ' tested just after, so these steps must stay in this order.
                        couleur_triangle()
                        ' Both offsets from the target spot (ctrl.Top, ctrl.Left + 30) must lie in
                        ' -10..10. With ctrl at Top 100, Left 200 the target is Left 230; a drop
                        ' at Top 95, Left 238 gives offsets -5 and 8 and is accepted.
                        If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 _
And triangle29_2.Left - (ctrl.Left + 30) <= 10 And triangle29_2.Left - (ctrl.Left + 30) >= -10 Then

                            ' On a d edge, colour 1 or 4 is accepted; g edges accept 3 or 4 and b
                            ' edges 2 or 4, so 4 passes every test in this handler.
                            If couleur = 1 Or couleur = 4 Then

                                ' chiffrage is called with chiffre set to the same edge name, and
                                ' the number is read back from chiffred, the variant matching the
                                ' d suffix.
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping writes the exact coordinates that the neighbour checks
                                ' below compare with =, which is why those checks need no
                                ' tolerance.
                                triangle29_2.Top = ctrl.Top
                                triangle29_2.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed, the same Enabled = False
                                ' test used here to find placed pieces. The refusals further down
                                ' therefore set Enabled back to True.
                                triangle29_2.Enabled = False
                                trg1 = 1
                            Else
                                ' In range but with a wrong colour, the piece returns to
                                ' triangle29_1's position and the handler ends, so no form opens
                                ' and the counter stays unchanged.
                                triangle29_2.Top = triangle29_1.Top
                                triangle29_2.Left = triangle29_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Only after a snap: look for a placed odd-index piece exactly 30 pixels to the right at
        ' the same Top, tested on its g edge with colour 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle()
                                ' Exact match only. After a snap to Left 230, Top 100, a neighbour
                                ' qualifies only at Left 260, Top 100.
                                If triangle29_2.Left + 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 turns on the form's second row, and chiffre3g holds
                                        ' this neighbour's number.
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole placement: the
                                        ' piece goes back to triangle29_1's spot and is enabled
                                        ' again, since the snap had disabled it.
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next


                Next
            Next
        End If

        ' The same lookup for a piece above: a placed odd-index piece 53 pixels higher at the same
        ' Left, tested on its b edge with colour 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                couleur_triangle()
                                ' With triangle29_2 at Top 100, the piece above must sit at Top
                                ' 47.
                                If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' trh1 turns on the third row, which pairs chiffre4b with
                                        ' chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle29_2.Top = triangle29_1.Top
                                        triangle29_2.Left = triangle29_1.Left
                                        triangle29_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Overlap check over even-index names, the series triangle29_2 belongs to. If a placed one
        ' has exactly the same Top and Left, the drop is cancelled. The check runs whether or not
        ' a snap happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle29_2 from matching itself once its own
                            ' snap has disabled it.
                            If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                triangle29_2.Enabled = True
                                triangle29_2.Top = triangle29_1.Top
                                triangle29_2.Left = triangle29_1.Left
                                triangle29_2.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If


                Next
            Next
        Next

        ' One calculseul form is created per snap. Show returns without waiting, so the labels are
        ' filled while the form is already on screen.
        If trg1 = 1 Then

            Dim calcul29 As New calculseul
            calcul29.Show()


            ' operation chooses the sign for every row: 1 '+', 2 '-', 3 'x', 4 ':'. With 1 the
            ' neighbour's number goes first; any other value outside 1 to 4 leaves this row's
            ' labels untouched.
            If operation = 1 Then
                calcul29.chiffre1.Text = chiffre2d
                calcul29.chiffre2.Text = chiffre1g
                calcul29.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' and ':' the operand that compares greater goes first. With chiffre2d = 5
                ' and chiffre1g = 3 the 5 comes first; with chiffre2d = 2 the Else branch puts 3
                ' first, and equal values also take the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul29.chiffre1.Text = chiffre2d
                    calcul29.chiffre2.Text = chiffre1g
                Else
                    calcul29.chiffre1.Text = chiffre1g
                    calcul29.chiffre2.Text = chiffre2d
                End If
                calcul29.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer on each call, before Rnd is drawn.
                Randomize()

    ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance.
    ' For example, Rnd = 0.7 gives 2.4, hence 2 and the swapped order.
    mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calcul29.chiffre1.Text = chiffre2d
                    calcul29.chiffre2.Text = chiffre1g
                Else
                    calcul29.chiffre1.Text = chiffre1g
                    calcul29.chiffre2.Text = chiffre2d
                End If
                calcul29.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul29.chiffre1.Text = chiffre2d
                    calcul29.chiffre2.Text = chiffre1g
                Else
                    calcul29.chiffre1.Text = chiffre1g
                    calcul29.chiffre2.Text = chiffre2d
                End If
                calcul29.signe1.Text = ":"
            End If
            ' The second row is filled only when the far-side neighbour was found, using the same
            ' operation rules with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul29.chiffre3.Text = chiffre3g
                    calcul29.chiffre4.Text = chiffre1d
                    calcul29.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul29.chiffre3.Text = chiffre3g
                        calcul29.chiffre4.Text = chiffre1d
                    Else
                        calcul29.chiffre3.Text = chiffre1d
                        calcul29.chiffre4.Text = chiffre3g
                    End If
                    calcul29.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul29.chiffre3.Text = chiffre3g
                        calcul29.chiffre4.Text = chiffre1d
                    Else
                        calcul29.chiffre3.Text = chiffre1d
                        calcul29.chiffre4.Text = chiffre3g
                    End If
                    calcul29.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul29.chiffre3.Text = chiffre3g
                        calcul29.chiffre4.Text = chiffre1d
                    Else
                        calcul29.chiffre3.Text = chiffre1d
                        calcul29.chiffre4.Text = chiffre3g
                    End If
                    calcul29.signe2.Text = ":"
                End If
            End If

            ' The third row is for the neighbour above, with chiffre4b against chiffre1h under the
            ' same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul29.chiffre5.Text = chiffre4b
                    calcul29.chiffre6.Text = chiffre1h
                    calcul29.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul29.chiffre5.Text = chiffre4b
                        calcul29.chiffre6.Text = chiffre1h
                    Else
                        calcul29.chiffre5.Text = chiffre1h
                        calcul29.chiffre6.Text = chiffre4b
                    End If
                    calcul29.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul29.chiffre5.Text = chiffre4b
                        calcul29.chiffre6.Text = chiffre1h
                    Else
                        calcul29.chiffre5.Text = chiffre1h
                        calcul29.chiffre6.Text = chiffre4b
                    End If
                    calcul29.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul29.chiffre5.Text = chiffre4b
                        calcul29.chiffre6.Text = chiffre1h
                    Else
                        calcul29.chiffre5.Text = chiffre1h
                        calcul29.chiffre6.Text = chiffre4b
                    End If
                    calcul29.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in its operand and result fields, and its result
            ' box is disabled, so only rows with a real pair are left to answer.
            If trd1 = 0 Then
                calcul29.chiffre3.Text = "/"
                calcul29.chiffre4.Text = "/"
                calcul29.resultat2.Text = "/"
                calcul29.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul29.chiffre5.Text = "/"
                calcul29.chiffre6.Text = "/"
                calcul29.resultat3.Text = "/"
                calcul29.resultat3.Enabled = False
            End If

            ' With both extra rows empty, the total field is disabled as well, leaving only the
            ' first row's result.
            If trd1 = 0 And trh1 = 0 Then
                calcul29.total.Text = "/"
                calcul29.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x", for example "3 x" when nombrechiffre is 3. Rows left empty keep
            ' their m labels.
            If chiffremultiple = 1 Then
                calcul29.m1.Text = nombrechiffre & " " & "x"
                calcul29.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul29.m3.Text = nombrechiffre & " " & "x"
                    calcul29.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul29.m5.Text = nombrechiffre & " " & "x"
                    calcul29.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If


        ' Second attempt, only when the right-of attempt did not snap: the same scan for a placed
        ' odd-index piece that triangle29_2 was dropped just to the left of, near (ctrl.Top,
        ' ctrl.Left - 30).
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Here the found piece's g edge is the one tested, with colour 3 or 4
                            ' accepted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                            couleur_triangle()
                            ' With ctrl at Top 100, Left 200 the target is Left 170. A drop at
                            ' Left 162 is 8 off and accepted; at Left 158 it is 12 off and
                            ' ignored.
                            If triangle29_2.Top - ctrl.Top <= 10 And triangle29_2.Top - ctrl.Top >= -10 _
And triangle29_2.Left - (ctrl.Left - 30) <= 10 And triangle29_2.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle29_2.Top = ctrl.Top
                                    triangle29_2.Left = ctrl.Left - 30
                                    triangle29_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this left-side snap.
                                    gauche = 1
                                Else
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' The far neighbour now lies 30 pixels further left. Its d edge is tested with colour
            ' 1 or 4, mirroring the first attempt.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' After a snap to Left 170, the neighbour must sit at exactly
                                    ' Left 140 with the same Top.
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The piece above is tested exactly as in the first attempt, but the result sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                    couleur_triangle()
                                    If triangle29_2.Top - 53 = ctrl3.Top And triangle29_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap check follows this attempt, snapped or not, and cancels the drop on
            ' an exact match with a placed even-index piece.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If


                    Next
                Next
            Next
            ' This form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g and chiffre4b
            ' with chiffre1h, each row ordered by the operation rules above.
            If trg2 = 1 Then


                Dim calcul7 As New calculseul
                calcul7.Show()
                If operation = 1 Then
                    calcul7.chiffre1.Text = chiffre2g
                    calcul7.chiffre2.Text = chiffre1d
                    calcul7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d
                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d


                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d
                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = ":"
                End If
                ' The second row appears only when the neighbour 30 pixels further left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul7.chiffre3.Text = chiffre3d
                        calcul7.chiffre4.Text = chiffre1g
                        calcul7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

    mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = ":"
                    End If
                End If
                ' The third row is for the piece above, with chiffre4b against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul7.chiffre5.Text = chiffre4b
                        calcul7.chiffre6.Text = chiffre1h
                        calcul7.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul7.chiffre5.Text = chiffre4b
                            calcul7.chiffre6.Text = chiffre1h
                        Else
                            calcul7.chiffre5.Text = chiffre1h
                            calcul7.chiffre6.Text = chiffre4b
                        End If
                        calcul7.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

    mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul7.chiffre5.Text = chiffre4b
                            calcul7.chiffre6.Text = chiffre1h
                        Else
                            calcul7.chiffre5.Text = chiffre1h
                            calcul7.chiffre6.Text = chiffre4b
                        End If
                        calcul7.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul7.chiffre5.Text = chiffre4b
                            calcul7.chiffre6.Text = chiffre1h
                        Else
                            calcul7.chiffre5.Text = chiffre1h
                            calcul7.chiffre6.Text = chiffre4b
                        End If
                        calcul7.signe3.Text = ":"
                    End If
                End If
                ' Empty rows get "/" and a disabled result, as in the first attempt.
                If trd2 = 0 Then
                    calcul7.chiffre3.Text = "/"
                    calcul7.chiffre4.Text = "/"
                    calcul7.resultat2.Text = "/"
                    calcul7.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul7.chiffre5.Text = "/"
                    calcul7.chiffre6.Text = "/"
                    calcul7.resultat3.Text = "/"
                    calcul7.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul7.total.Text = "/"
                    calcul7.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the first attempt, for the rows this
                ' attempt filled.
                If chiffremultiple = 1 Then
                    calcul7.m1.Text = nombrechiffre & " " & "x"
                    calcul7.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul7.m3.Text = nombrechiffre & " " & "x"
                        calcul7.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul7.m5.Text = nombrechiffre & " " & "x"
                        calcul7.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' Third attempt, only when neither side snapped: look for a placed odd-index piece
        ' directly above, with triangle29_2 dropped near (ctrl.Top + 53, ctrl.Left).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle29_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Here the found piece's b edge is tested, accepting colour 2 or 4.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' The 53 is taken off before the tolerance test. With ctrl at Top 100
                            ' the target is Top 153, and a drop at Top 160 leaves 7, which is
                            ' accepted if Left is also within 10.
                            If triangle29_2.Top - ctrl.Top - 53 <= 10 And triangle29_2.Top - ctrl.Top - 53 >= -10 _
And triangle29_2.Left - ctrl.Left <= 10 And triangle29_2.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    ' The snap puts the piece exactly 53 pixels below the found
                                    ' piece, the offset the exact-match checks rely on.
                                    triangle29_2.Top = ctrl.Top + 53
                                    triangle29_2.Left = ctrl.Left
                                    triangle29_2.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Side neighbours after a below-snap: first the one 30 pixels to the left, tested on
            ' its d edge with colour 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    If triangle29_2.Left - 30 = ctrl2.Left And triangle29_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' Next the one 30 pixels to the right, tested on its g edge with colour 3 or 4. In
            ' this attempt trh3 marks this right-hand neighbour, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle29_2.Left + 30 = ctrl3.Left And triangle29_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle29_2.Top = triangle29_1.Top
                                            triangle29_2.Left = triangle29_1.Left
                                            triangle29_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap check as in the other attempts.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_2.Top = ctrl4.Top And triangle29_2.Left = ctrl4.Left And ctrl4.Name <> "triangle29_2" Then
                                    triangle29_2.Enabled = True
                                    triangle29_2.Top = triangle29_1.Top
                                    triangle29_2.Left = triangle29_1.Left
                                    triangle29_2.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If


                    Next
                Next
            Next
            ' This form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then


                Dim calcul13 As New calculseul
                calcul13.Show()


                If operation = 1 Then
                    calcul13.chiffre1.Text = chiffre2b
                    calcul13.chiffre2.Text = chiffre1h
                    calcul13.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul13.chiffre1.Text = chiffre2b
                        calcul13.chiffre2.Text = chiffre1h
                    Else
                        calcul13.chiffre1.Text = chiffre1h
                        calcul13.chiffre2.Text = chiffre2b
                    End If
                    calcul13.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul13.chiffre1.Text = chiffre2b
                        calcul13.chiffre2.Text = chiffre1h
                    Else
                        calcul13.chiffre1.Text = chiffre1h
                        calcul13.chiffre2.Text = chiffre2b
                    End If
                    calcul13.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul13.chiffre1.Text = chiffre2b
                        calcul13.chiffre2.Text = chiffre1h
                    Else
                        calcul13.chiffre1.Text = chiffre1h
                        calcul13.chiffre2.Text = chiffre2b
                    End If
                    calcul13.signe1.Text = ":"
                End If
                ' The second row appears when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul13.chiffre3.Text = chiffre3d
                        calcul13.chiffre4.Text = chiffre1g
                        calcul13.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul13.chiffre3.Text = chiffre3d
                            calcul13.chiffre4.Text = chiffre1g
                        Else
                            calcul13.chiffre3.Text = chiffre1g
                            calcul13.chiffre4.Text = chiffre3d
                        End If
                        calcul13.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

    mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul13.chiffre3.Text = chiffre3d
                            calcul13.chiffre4.Text = chiffre1g
                        Else
                            calcul13.chiffre3.Text = chiffre1g
                            calcul13.chiffre4.Text = chiffre3d
                        End If
                        calcul13.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul13.chiffre3.Text = chiffre3d
                            calcul13.chiffre4.Text = chiffre1g
                        Else
                            calcul13.chiffre3.Text = chiffre1g
                            calcul13.chiffre4.Text = chiffre3d
                        End If
                        calcul13.signe2.Text = ":"
                    End If
                End If

                ' The third row here pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then


                        calcul13.chiffre5.Text = chiffre4g
                        calcul13.chiffre6.Text = chiffre1d
                        calcul13.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul13.chiffre5.Text = chiffre4g
                            calcul13.chiffre6.Text = chiffre1d
                        Else
                            calcul13.chiffre5.Text = chiffre1d
                            calcul13.chiffre6.Text = chiffre4g
                        End If
                        calcul13.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

    mul = Int(2 * Rnd + 1)
                        If mul = 1 Then
                            calcul13.chiffre5.Text = chiffre4g
                            calcul13.chiffre6.Text = chiffre1d
                        Else
                            calcul13.chiffre5.Text = chiffre1d
                            calcul13.chiffre6.Text = chiffre4g
                        End If
                        calcul13.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul13.chiffre5.Text = chiffre4g
                            calcul13.chiffre6.Text = chiffre1d
                        Else
                            calcul13.chiffre5.Text = chiffre1d
                            calcul13.chiffre6.Text = chiffre4g
                        End If
                        calcul13.signe3.Text = ":"
                    End If
                End If

                ' Empty rows get "/" and a disabled result, as in the other attempts.
                If trd3 = 0 Then
                    calcul13.chiffre3.Text = "/"
                    calcul13.chiffre4.Text = "/"
                    calcul13.resultat2.Text = "/"
                    calcul13.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul13.chiffre5.Text = "/"
                    calcul13.chiffre6.Text = "/"
                    calcul13.resultat3.Text = "/"
                    calcul13.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul13.total.Text = "/"
                    calcul13.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other attempts, for the rows this
                ' attempt filled.
                If chiffremultiple = 1 Then
                    calcul13.m1.Text = nombrechiffre & " " & "x"
                    calcul13.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul13.m3.Text = nombrechiffre & " " & "x"
                        calcul13.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul13.m5.Text = nombrechiffre & " " & "x"
                        calcul13.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If
        ' Nothing snapped, because no placed piece was in range or the piece was not high enough
        ' above socle1. It returns to triangle29_1's position and no form opens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_2.Top = triangle29_1.Top
            triangle29_2.Left = triangle29_1.Left
        End If
        ' Any snap that survived every check adds one to compteurtriangle and shows it in
        ' compteur, even when no extra neighbour was found.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
