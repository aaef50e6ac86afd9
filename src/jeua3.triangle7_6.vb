' Handles the mouse release on the triangle7_6 piece. A right release swaps it for triangle7_1.
' Any other release tries to snap it next to a piece already placed in Panel1 and then opens a
' calculseul form with one arithmetic row per touching side. Placement is tried in a fixed order:
' to the right of a placed piece, then to its left, then below it, and each later try runs only
' when no earlier one snapped. Each try reads the neighbours' side colours and numbers through the
' shared couleur1, couleur, chiffre and chiffred/chiffreg/chiffreb fields by calling
' couleur_triangle and chiffrage. A mismatch or an occupied spot sends the piece back to
' triangle7_1's position. The trg, trd and trh flags record which sides touched, choose which form
' rows are filled, and a successful drop adds one to compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right. Any value other than 2, a middle
    ''' release included, goes through the placement logic, but only 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle7_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_6.MouseUpEvent
        ' Right button swaps the visible piece for triangle7_1. The placement logic below does not
        ' run after a right release.
        If e.button = 2 Then
            triangle7_6.Visible = False
            triangle7_1.Visible = True
            ' BringToFront keeps the newly shown triangle7_1 drawn above any control that overlaps
            ' it.
            triangle7_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on every release, so contacts from an earlier drop never
        ' carry over. trg1/trd1/trh1 belong to the right-of-piece try, trg2/trd2/trh2 to the
        ' left-of-piece try and trg3/trd3/trh3 to the below-piece try. In each group the trg flag
        ' marks the anchor contact and the other two mark extra contacts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own sides. chiffre1g pairs with a neighbour's d
        ' number, chiffre1d with a neighbour's g number and chiffre1h with a neighbour's b number
        ' in the form rows below.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 5

        ' First try: walk every name from triangle1_1 to triangle61_5 with an odd suffix (1, 3 or
        ' 5) and look for a placed piece that this one was dropped just to the right of. For each
        ' of the 183 names the inner loop scans all of Panel1.Controls, so the cost grows with the
        ' control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds names such as "triangle12_3". A name that no control carries simply
                ' matches nothing.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The socle test accepts only
                        ' drops whose Top lies at least one piece height above the base; for
                        ' example, with socle1.Top at 500 and a height of 53, Top must be under
                        ' 447.
                        If ctrl.Enabled = False And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur1 is set right before
                            ' couleur_triangle is called, and couleur is tested right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is plus or minus 10 on both axes around the spot 30
                            ' to the right of the placed piece. For a piece at Left 100, Top 200,
                            ' a drop at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5,
                            ' so it snaps to Left 130, Top 200.
                            If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And (triangle7_6.Left - (ctrl.Left + 30) <= 10 And triangle7_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 2 and 4 on the neighbour's d side accept the piece
                                ' here. Any other code ends the whole drop at once, so the left
                                ' and below tries are never reached.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same d-side key goes to chiffrage, and the handler reads
                                    ' the result from chiffred. chiffre2d keeps it for row 1 of
                                    ' the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies exact coordinates from the placed piece,
                                    ' which is why the later neighbour and occupancy checks can
                                    ' use plain equality instead of a tolerance.
                                    triangle7_6.Top = ctrl.Top
                                    triangle7_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same test applied
                                    ' to the other pieces. The scan keeps running, so later pieces
                                    ' are compared against the snapped position.
                                    triangle7_6.Enabled = False
                                    ' trg1 = 1 unlocks the extra-contact checks, the form and the
                                    ' counter, and it stops the left and below tries from running.
                                    trg1 = 1
                                Else

                                    ' Rejection returns the piece to triangle7_1's position and
                                    ' leaves with no form and no counter change.
                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Extra contact on the right: after a snap, look for a placed odd piece exactly 30 further
        ' right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is read here because it faces this
                                ' piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is enough because the snap just set coordinates
                                ' copied from a placed piece.
                                If triangle7_6.Left + 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 fit a g side. Any other code undoes the snap
                                    ' and re-enables the piece, so the whole drop fails even
                                    ' though the anchor matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Sending the piece back here also means re-enabling it,
                                        ' because the snap above had already disabled it.
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Extra contact above: a placed odd piece exactly 53 higher at the same Left, read on its
        ' b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                    ' Codes 3 and 4 fit a b side. chiffre4b then feeds row 3,
                                    ' paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Any other colour on the upper neighbour also cancels the
                                        ' drop, even after the anchor and the right neighbour were
                                        ' accepted.
                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        triangle7_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over pieces with even suffixes 2, 4 and 6: a placed one at exactly this
        ' position means the spot is taken. It runs even when trg1 is 0, so an unsnapped drop that
        ' lands exactly on a placed even piece also ends here and skips the other two tries.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle7_6 is an even piece and is disabled once it has snapped.
                            If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                ' Re-enabling undoes the placed mark that the snap set, so the
                                ' piece no longer counts as placed.
                                triangle7_6.Enabled = True
                                triangle7_6.Top = triangle7_1.Top
                                triangle7_6.Left = triangle7_1.Left
                                triangle7_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Only a snapped right-hand placement reaches the form. Every successful drop opens a new
        ' calculseul instance.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the sign for every row. 1 adds in a fixed order, 2 subtracts with
            ' the larger number first, 3 multiplies in a random order and 4 divides with the
            ' larger number first. Any other value leaves the operand and sign labels untouched.
            If operation = 1 Then
                ' Row 1 pairs the anchor's d number with this piece's g number, 3.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Larger first: with chiffre2d at 7 the row reads 7 - 3, and with chiffre2d at 2
                ' it reads 3 - 2. Equal values take the Else branch, which gives the same text
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with equal odds; a Rnd of 0.7 gives Int(2.4) = 2, which puts this
                ' piece's number first.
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
                ' Division uses the same larger-first rule as subtraction, so with chiffre2d at 6
                ' the row reads 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If
            ' CALCUL DE LA SECONDE LIGNE DU TRIANGLE

            If trd1 = 1 Then


                ' Row 2 is filled only when the right-hand neighbour matched. Its g number meets
                ' this piece's d number, 2.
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
                    ' Each row draws its own random order, so rows 1 and 2 can come out in
                    ' different orders.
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

            ' calcul de la 3ème ligne

            If trh1 = 1 Then
                ' Row 3 is filled only when the upper neighbour matched. Its b number meets this
                ' piece's h number, 5.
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

            ' A row with no contact shows "/" in its operands and result, and its result control
            ' is disabled.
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


            ' The total is blanked only when both extra rows are missing; a single extra row keeps
            ' it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x", for example "4 x" when nombrechiffre is 4. Rows left at "/" get no
            ' prefix.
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

        ''''''''TRIANGLE GAUCHE

        If trg1 = 0 Then
            ' Second try, reached only when no right-hand snap happened: the same scan, this time
            ' for a spot 30 to the left of a placed piece, read on that piece's g side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                                ' For "triangle12_3" this gives "coul12_3g", the side that faces
                                ' this piece's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window around ctrl.Left - 30: for a piece at Left 100, a drop at
                                ' Left 64 gives 64 - 70 = -6, which is inside the window, so the
                                ' piece snaps to Left 70.
                                If triangle7_6.Top - ctrl.Top <= 10 And triangle7_6.Top - ctrl.Top >= -10 And (triangle7_6.Left - (ctrl.Left - 30) <= 10 And triangle7_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Codes 1 and 4 accept. A rejection ends the drop, so the
                                    ' below try never runs.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_6.Top = ctrl.Top
                                        triangle7_6.Left = ctrl.Left - 30
                                        triangle7_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else

                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra contact further left: a placed odd piece exactly 30 to the left at the same
            ' Top, read on its d side with codes 2 or 4. It fills chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Extra contact above, checked as in the first try. It reuses chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle7_6.Top - 53 = ctrl3.Top And triangle7_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupancy check as in the first try. It also runs when this try did not
            ' snap, and a hit ends the handler before the below try.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    triangle7_6.Enabled = True
                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form for the left-hand placement: row 1 is the anchor's g number with this piece's d
            ' number, 2.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2g at 5 the subtraction reads 5 - 2; with chiffre2g at 1 it
                    ' reads 2 - 1.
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
                ' calcul de la deuxième ligne du triangle galche


                If trd2 = 1 Then


                    ' Row 2 is the left neighbour's d number with this piece's g number, 3.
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

                ' calcul de la 3ème ligne

                If trh2 = 1 Then
                    ' Row 3 is the upper neighbour's b number with this piece's h number, 5, just
                    ' as in the first try.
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

                ' As in the first try, missing contacts turn their rows into "/" and disable the
                ' matching result controls.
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

                ' The prefix rule is the same here, keyed on trd2 and trh2.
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


        '''''''''''' TRAINGLE BAS


        If trg1 = 0 And trg2 = 0 Then
            ' Third try, reached only when neither side snapped: a spot 53 below a placed piece,
            ' read on that piece's b side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Window: Top - ctrl.Top - 53 and Left - ctrl.Left must both lie
                                ' within plus or minus 10. For a piece at Top 200, Left 100, a
                                ' drop at Top 258, Left 96 gives 5 and -4, so the piece snaps to
                                ' Top 253, Left 100.
                                If triangle7_6.Top - ctrl.Top - 53 <= 10 And triangle7_6.Top - ctrl.Top - 53 >= -10 And (triangle7_6.Left - ctrl.Left <= 10 And triangle7_6.Left - ctrl.Left >= -10) Then
                                    ' Codes 3 and 4 accept. Any other code sends the piece back
                                    ' and leaves.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle7_6.Top = ctrl.Top + 53
                                        triangle7_6.Left = ctrl.Left
                                        triangle7_6.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle7_6.Top = triangle7_1.Top
                                        triangle7_6.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Extra contact on the left: a placed odd piece exactly 30 to the left, read on its d
            ' side. It fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle7_6.Left - 30 = ctrl2.Left And triangle7_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Extra contact on the right: a placed odd piece exactly 30 to the right, read on its
            ' g side with codes 1 or 4. It fills chiffre4g and trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle7_6.Left + 30 = ctrl3.Left And triangle7_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_6.Top = triangle7_1.Top
                                            triangle7_6.Left = triangle7_1.Left
                                            triangle7_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The occupancy check again, on the snapped position if this try matched or on the raw
            ' drop position if it did not.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_6.Top = ctrl4.Top And triangle7_6.Left = ctrl4.Left And ctrl4.Name <> "triangle7_6" Then
                                    triangle7_6.Enabled = True
                                    triangle7_6.Top = triangle7_1.Top
                                    triangle7_6.Left = triangle7_1.Left
                                    triangle7_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the below placement: row 1 is the anchor's b number with h, 5; row 2 is the
            ' left neighbour's d number with g, 3; row 3 is the right neighbour's g number with d,
            ' 2.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                ' calcul de la deuxième ligne du triangle 

                If trd3 = 1 Then


                    ' Row 2 here comes from the left neighbour found on the bottom path, paired
                    ' with chiffre1g.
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


                ' calcul de la 3ème ligne

                If trh3 = 1 Then
                    ' On this path row 3 holds the right-hand neighbour rather than an upper one,
                    ' so it uses chiffre4g and chiffre1d.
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

                ' Missing contacts on this path are blanked and disabled the same way, keyed on
                ' trd3 and trh3.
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

                ' The prefix rule is the same here, keyed on trd3 and trh3.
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

        ' Reached only when no try snapped and no check left early, so the piece goes back to
        ' triangle7_1's position. Enabled stays untouched because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_6.Top = triangle7_1.Top
            triangle7_6.Left = triangle7_1.Left
        End If

        ' At most one of the three flags can be 1, since each later try runs only when the earlier
        ' ones are 0. The counter therefore rises by exactly one per successful drop, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
