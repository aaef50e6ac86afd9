' Handles the release of the draggable piece triangle46_2 on Panel1. It tries to snap the piece
' beside an already placed triangle, checks edge colours through couleur_triangle, and reads each
' touching edge's number through chiffrage. Three placements are tried in order: to the right of a
' neighbour, then to its left, then below it, and a later one runs only when no earlier one
' snapped. After a snap, up to two more touching neighbours are matched by exact coordinates, and
' a scan of even-numbered pieces rejects an occupied spot. A successful drop opens a calculseul
' form with one exercise per matched edge and increments compteurtriangle, while a failed check
' sends the piece back to triangle46_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Nearly all state lives outside this method: trg1..trh3, chiffre*, couleur, couleur1,
    ''' chiffre, operation, compteurtriangle. Order matters at every lookup: couleur1 must be set
    ''' before couleur_triangle() runs and couleur is read right after it, and chiffre must be set
    ''' before chiffrage() runs and chiffred, chiffreg or chiffreb is read right after it.
    ''' </summary>
    Private Sub triangle46_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_2.MouseUpEvent
        ' Button 2 swaps triangle46_2 for triangle46_3. The snapping code below does not run after a
        ' right release.
        If e.button = 2 Then
            triangle46_2.Visible = False
            triangle46_3.Visible = True
            ' BringToFront puts the replacement above the other controls in the panel, so it is
            ' not drawn under pieces placed later.
            triangle46_3.BringToFront()
            Exit Sub

        End If


        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2 still
        ' runs the snapping below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers, fixed for triangle46_2: 3 for g, 6 for d and 2 for h. Each
        ' is paired in the exercises with the number on the neighbour edge that touches it.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 2

        ' Builds candidate names triangle1_1 through triangle61_5 using only the odd second
        ' indices 1, 3 and 5, which gives 183 names. Each name is compared against every control
        ' in Panel1, so the work is 183 times the number of controls.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps the rest.
                ' For triangle12_3 it gives "12_3"; the length 12 only has to exceed what is left.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed. The piece may snap
                        ' only while its Top is above socle1.Top minus one triangle height: with
                        ' socle1.Top 500 and a height of 53, triangle46_2.Top must be below 447.
                        If ctrl.Enabled = False And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                            ' For triangle12_3 this yields "coul12_3d", the d edge of the
                            ' candidate neighbour, which is the edge that faces triangle46_2 when
                            ' it sits 30 px to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 px around (ctrl.Top, ctrl.Left + 30). With a
                            ' neighbour at Top 205, Left 120, the target is Left 150, and a piece
                            ' dropped at Top 210, Left 145 differs by 5 and -5, so it snaps.
                            If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left + 30) <= 10 And triangle46_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' For this right-hand snap, only colours 1 and 4 on the
                                ' neighbour's d edge are accepted. Any other colour inside the
                                ' window rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre uses the same name as couleur1, so the number read
                                    ' belongs to the same d edge whose colour was just checked.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to exact coordinates. The later neighbour checks and
                                    ' the overlap scan compare positions with plain equality and
                                    ' depend on this alignment.
                                    triangle46_2.Top = ctrl.Top
                                    triangle46_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, exactly like the
                                    ' neighbours it is tested against. For this reason the overlap
                                    ' scan below has to exclude triangle46_2 by name.
                                    triangle46_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle46_1's
                                    ' position and leaves the method: no form opens and the
                                    ' counter stays unchanged.
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next

            Next

        Next

        ' Looks for a second neighbour touching the piece's other side. Because the piece is now
        ' aligned, the test is exact: a piece snapped at Left 150 needs a neighbour at Left 180
        ' with the same Top.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The g edge of the neighbour to the right is the one facing
                                ' triangle46_2. Only colours 2 and 4 are accepted on that edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_2.Left + 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Rejecting at this stage also re-enables the piece, which
                                        ' undoes the Enabled = False set during the snap so that
                                        ' it no longer counts as placed.
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If
        ' Third side: a neighbour exactly 53 px above. A piece at Top 205 needs one at Top 152
        ' with the same Left. Any colour from 1 to 4 is accepted on its b edge, so only a value
        ' outside that range rejects.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next

        End If


        ' Overlap scan over the even second indices 2, 4 and 6. If a placed piece already sits at
        ' exactly the same Top and Left, the slot is taken and the drop is undone. The name test
        ' skips triangle46_2 itself, which is even-indexed and now disabled at its own
        ' coordinates.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                triangle46_2.Enabled = True
                                triangle46_2.Top = triangle46_1.Top
                                triangle46_2.Left = triangle46_1.Left
                                triangle46_2.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next

            Next

        Next
        ' One calculseul form opens per successful drop. Show does not wait, so the labels are
        ' filled after the form is already visible.
        If trg1 = 1 Then
            Dim calcul7 As New calculseul
            calcul7.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Row 1 pairs
            ' the neighbour's d number chiffre2d with this piece's chiffre1g, which is 3.
            If operation = 1 Then

                calcul7.chiffre1.Text = chiffre2d
                calcul7.chiffre2.Text = chiffre1g
                calcul7.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. chiffre2d = 5 gives "5 - 3", chiffre2d
                ' = 2 gives "3 - 2", and on a tie the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul7.chiffre1.Text = chiffre2d
                    calcul7.chiffre2.Text = chiffre1g
                Else
                    calcul7.chiffre1.Text = chiffre1g
                    calcul7.chiffre2.Text = chiffre2d
                End If
                calcul7.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. For example, Rnd 0.7 gives 2.4, so mul is 2 and this
                ' piece's number is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul7.chiffre1.Text = chiffre2d
                    calcul7.chiffre2.Text = chiffre1g
                Else
                    calcul7.chiffre1.Text = chiffre1g
                    calcul7.chiffre2.Text = chiffre2d
                End If
                calcul7.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the larger number
                ' is always the dividend.
                If chiffre2d > chiffre1g Then
                    calcul7.chiffre1.Text = chiffre2d
                    calcul7.chiffre2.Text = chiffre1g
                Else
                    calcul7.chiffre1.Text = chiffre1g
                    calcul7.chiffre2.Text = chiffre2d
                End If
                calcul7.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d, which is 6.
            If trd1 = 1 Then
                If operation = 1 Then

                    calcul7.chiffre3.Text = chiffre3g
                    calcul7.chiffre4.Text = chiffre1d
                    calcul7.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul7.chiffre3.Text = chiffre3g
                        calcul7.chiffre4.Text = chiffre1d
                    Else
                        calcul7.chiffre3.Text = chiffre1d
                        calcul7.chiffre4.Text = chiffre3g
                    End If
                    calcul7.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul7.chiffre3.Text = chiffre3g
                        calcul7.chiffre4.Text = chiffre1d
                    Else
                        calcul7.chiffre3.Text = chiffre1d
                        calcul7.chiffre4.Text = chiffre3g
                    End If
                    calcul7.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul7.chiffre3.Text = chiffre3g
                        calcul7.chiffre4.Text = chiffre1d
                    Else
                        calcul7.chiffre3.Text = chiffre1d
                        calcul7.chiffre4.Text = chiffre3g
                    End If
                    calcul7.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the neighbour above matched. It pairs chiffre4b with
            ' chiffre1h, which is 2.
            If trh1 = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' An unused row shows "/" in both operands and in its result box, and the result box
            ' is disabled so nothing can be typed into it.
            If trd1 = 0 Then
                calcul7.chiffre3.Text = "/"
                calcul7.chiffre4.Text = "/"
                calcul7.resultat2.Text = "/"
                calcul7.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcul7.chiffre5.Text = "/"
                calcul7.chiffre6.Text = "/"
                calcul7.resultat3.Text = "/"
                calcul7.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are unused, which leaves a
            ' single exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul7.total.Text = "/"
                calcul7.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label used in the form gets a prefix such as
            ' "10 x" when nombrechiffre is 10. Rows 2 and 3 get the prefix only if they were
            ' filled.
            If chiffremultiple = 1 Then
                calcul7.m1.Text = nombrechiffre & " x"
                calcul7.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul7.m3.Text = nombrechiffre & " x"
                    calcul7.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul7.m5.Text = nombrechiffre & " x"
                    calcul7.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the right-hand snap failed. It mirrors the first: the
        ' piece goes 30 px left of the neighbour and is checked against that neighbour's g edge.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window around ctrl.Left - 30: for a neighbour at Left 120, any
                                ' drop Left from 80 to 100 with a Top within 10 px snaps the piece
                                ' to Left 90.
                                If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left - 30) <= 10 And triangle46_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The neighbour's g edge faces the piece here, so only colours
                                    ' 2 and 4 are accepted.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_2.Top = ctrl.Top
                                        triangle46_2.Left = ctrl.Left - 30
                                        triangle46_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-hand snap. Nothing
                                        ' in this handler reads it or resets it.
                                        gauche = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next
            ' Extra neighbour exactly 30 px to the left of the snapped piece, checked on its d
            ' edge with colours 1 or 4. A piece at Left 90 needs one at Left 60.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match is needed: both Left and Top must be equal,
                                    ' since the piece was already aligned by the snap.
                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' As in the first placement, rejecting here re-enables
                                            ' the piece so that it stops counting as placed.
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If

            ' Neighbour exactly 53 px above, as in the first placement. It writes the same
            ' chiffre4b field but sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' For a piece snapped at Top 205, Left 90, the neighbour must
                                    ' sit at Top 152, Left 90.
                                    If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next

                Next

            End If

            ' This overlap scan runs whether or not the left-hand snap happened. If no snap
            ' occurred, it can still reset the piece when it was dropped exactly onto a placed
            ' even-indexed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The name exclusion is needed again, because after a snap
                                ' triangle46_2 is disabled and its position equals itself.
                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next

            Next
            ' Row pairings for the left-hand snap: chiffre2g with chiffre1d = 6, chiffre3d with
            ' chiffre1g = 3, and chiffre4b with chiffre1h = 2.
            If trg2 = 1 Then
                Dim calcul7b As New calculseul
                calcul7b.Show()
                If operation = 1 Then

                    calcul7b.chiffre1.Text = chiffre2g
                    calcul7b.chiffre2.Text = chiffre1d
                    calcul7b.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul7b.chiffre1.Text = chiffre2g
                        calcul7b.chiffre2.Text = chiffre1d
                    Else
                        calcul7b.chiffre1.Text = chiffre1d
                        calcul7b.chiffre2.Text = chiffre2g
                    End If
                    calcul7b.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip as for the first placement: mul 1 puts the neighbour's number
                    ' first and mul 2 puts this piece's number first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul7b.chiffre1.Text = chiffre2g
                        calcul7b.chiffre2.Text = chiffre1d
                    Else
                        calcul7b.chiffre1.Text = chiffre1d
                        calcul7b.chiffre2.Text = chiffre2g
                    End If
                    calcul7b.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul7b.chiffre1.Text = chiffre2g
                        calcul7b.chiffre2.Text = chiffre1d
                    Else
                        calcul7b.chiffre1.Text = chiffre1d
                        calcul7b.chiffre2.Text = chiffre2g
                    End If
                    calcul7b.signe1.Text = ":"
                End If

                ' Row 2 of this form uses the left-hand neighbour found at Left - 30.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul7b.chiffre3.Text = chiffre3d
                        calcul7b.chiffre4.Text = chiffre1g
                        calcul7b.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul7b.chiffre3.Text = chiffre3d
                            calcul7b.chiffre4.Text = chiffre1g
                        Else
                            calcul7b.chiffre3.Text = chiffre1g
                            calcul7b.chiffre4.Text = chiffre3d
                        End If
                        calcul7b.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul7b.chiffre3.Text = chiffre3d
                            calcul7b.chiffre4.Text = chiffre1g
                        Else
                            calcul7b.chiffre3.Text = chiffre1g
                            calcul7b.chiffre4.Text = chiffre3d
                        End If
                        calcul7b.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul7b.chiffre3.Text = chiffre3d
                            calcul7b.chiffre4.Text = chiffre1g
                        Else
                            calcul7b.chiffre3.Text = chiffre1g
                            calcul7b.chiffre4.Text = chiffre3d
                        End If
                        calcul7b.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the neighbour above, with the same operand order rules as rows 1 and
                ' 2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        calcul7b.chiffre5.Text = chiffre4b
                        calcul7b.chiffre6.Text = chiffre1h
                        calcul7b.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul7b.chiffre5.Text = chiffre4b
                            calcul7b.chiffre6.Text = chiffre1h
                        Else
                            calcul7b.chiffre5.Text = chiffre1h
                            calcul7b.chiffre6.Text = chiffre4b
                        End If
                        calcul7b.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul7b.chiffre5.Text = chiffre4b
                            calcul7b.chiffre6.Text = chiffre1h
                        Else
                            calcul7b.chiffre5.Text = chiffre1h
                            calcul7b.chiffre6.Text = chiffre4b
                        End If
                        calcul7b.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul7b.chiffre5.Text = chiffre4b
                            calcul7b.chiffre6.Text = chiffre1h
                        Else
                            calcul7b.chiffre5.Text = chiffre1h
                            calcul7b.chiffre6.Text = chiffre4b
                        End If
                        calcul7b.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked the same way as in the first form, so the
                ' learner only sees exercises for edges that actually touch.
                If trd2 = 0 Then
                    calcul7b.chiffre3.Text = "/"
                    calcul7b.chiffre4.Text = "/"
                    calcul7b.resultat2.Text = "/"
                    calcul7b.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul7b.chiffre5.Text = "/"
                    calcul7b.chiffre6.Text = "/"
                    calcul7b.resultat3.Text = "/"
                    calcul7b.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul7b.total.Text = "/"
                    calcul7b.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule: m1 and m2 always, m3 to m6 only for
                ' filled rows.
                If chiffremultiple = 1 Then
                    calcul7b.m1.Text = nombrechiffre & " x"
                    calcul7b.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul7b.m3.Text = nombrechiffre & " x"
                        calcul7b.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul7b.m5.Text = nombrechiffre & " x"
                        calcul7b.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when both side snaps failed. The piece goes directly below a
        ' neighbour. A neighbour at Top 152, Left 120 accepts drops with Top 195 to 215 and Left
        ' 110 to 130, and the piece snaps to Top 205, Left 120.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The b edge of the neighbour above is checked, and any colour
                                ' from 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_2.Top - ctrl.Top - 53 <= 10 And triangle46_2.Top - ctrl.Top - 53 >= -10 And triangle46_2.Left - ctrl.Left <= 10 And triangle46_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps one row of 53 px lower, with its Left
                                        ' aligned to the neighbour's Left.
                                        triangle46_2.Top = ctrl.Top + 53
                                        triangle46_2.Left = ctrl.Left
                                        triangle46_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next

            ' Extra neighbour exactly 30 px to the left, d edge, colours 1 or 4. Its number goes
            ' to chiffre3d and the flag is trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Extra neighbour exactly 30 px to the right, g edge, colours 2 or 4. In this
            ' placement the third row holds this side neighbour rather than one above.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A piece snapped at Left 120 needs this neighbour at Left 150
                                    ' with the same Top.
                                    If triangle46_2.Left + 30 = ctrl3.Left And triangle46_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Same occupied-slot scan over the even second indices, with triangle46_2 excluded by
            ' name.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next
            ' Row pairings for the snap below: chiffre2b with chiffre1h = 2, chiffre3d with
            ' chiffre1g = 3, and chiffre4g with chiffre1d = 6.
            If trg3 = 1 Then
                Dim calcul7c As New calculseul
                calcul7c.Show()
                If operation = 1 Then

                    calcul7c.chiffre1.Text = chiffre2b
                    calcul7c.chiffre2.Text = chiffre1h
                    calcul7c.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger number first again. chiffre2b = 1 gives "2 - 1", and chiffre2b = 7
                    ' gives "7 - 2".
                    If chiffre2b > chiffre1h Then
                        calcul7c.chiffre1.Text = chiffre2b
                        calcul7c.chiffre2.Text = chiffre1h
                    Else
                        calcul7c.chiffre1.Text = chiffre1h
                        calcul7c.chiffre2.Text = chiffre2b
                    End If
                    calcul7c.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul7c.chiffre1.Text = chiffre2b
                        calcul7c.chiffre2.Text = chiffre1h
                    Else
                        calcul7c.chiffre1.Text = chiffre1h
                        calcul7c.chiffre2.Text = chiffre2b
                    End If
                    calcul7c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul7c.chiffre1.Text = chiffre2b
                        calcul7c.chiffre2.Text = chiffre1h
                    Else
                        calcul7c.chiffre1.Text = chiffre1h
                        calcul7c.chiffre2.Text = chiffre2b
                    End If
                    calcul7c.signe1.Text = ":"
                End If

                ' Row 2 of this form uses the left-hand neighbour found at Left - 30.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calcul7c.chiffre3.Text = chiffre3d
                        calcul7c.chiffre4.Text = chiffre1g
                        calcul7c.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul7c.chiffre3.Text = chiffre3d
                            calcul7c.chiffre4.Text = chiffre1g
                        Else
                            calcul7c.chiffre3.Text = chiffre1g
                            calcul7c.chiffre4.Text = chiffre3d
                        End If
                        calcul7c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul7c.chiffre3.Text = chiffre3d
                            calcul7c.chiffre4.Text = chiffre1g
                        Else
                            calcul7c.chiffre3.Text = chiffre1g
                            calcul7c.chiffre4.Text = chiffre3d
                        End If
                        calcul7c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul7c.chiffre3.Text = chiffre3d
                            calcul7c.chiffre4.Text = chiffre1g
                        Else
                            calcul7c.chiffre3.Text = chiffre1g
                            calcul7c.chiffre4.Text = chiffre3d
                        End If
                        calcul7c.signe2.Text = ":"
                    End If
                End If
                ' Row 3 of this form uses the right-hand neighbour. Its number comes from
                ' chiffre4g rather than chiffre4b.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul7c.chiffre5.Text = chiffre4g
                        calcul7c.chiffre6.Text = chiffre1d
                        calcul7c.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul7c.chiffre5.Text = chiffre4g
                            calcul7c.chiffre6.Text = chiffre1d
                        Else
                            calcul7c.chiffre5.Text = chiffre1d
                            calcul7c.chiffre6.Text = chiffre4g
                        End If
                        calcul7c.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul7c.chiffre5.Text = chiffre4g
                            calcul7c.chiffre6.Text = chiffre1d
                        Else
                            calcul7c.chiffre5.Text = chiffre1d
                            calcul7c.chiffre6.Text = chiffre4g
                        End If
                        calcul7c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul7c.chiffre5.Text = chiffre4g
                            calcul7c.chiffre6.Text = chiffre1d
                        Else
                            calcul7c.chiffre5.Text = chiffre1d
                            calcul7c.chiffre6.Text = chiffre4g
                        End If
                        calcul7c.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matching neighbour are blanked and locked as in the other two
                ' forms.
                If trd3 = 0 Then
                    calcul7c.chiffre3.Text = "/"
                    calcul7c.chiffre4.Text = "/"
                    calcul7c.resultat2.Text = "/"
                    calcul7c.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul7c.chiffre5.Text = "/"
                    calcul7c.chiffre6.Text = "/"
                    calcul7c.resultat3.Text = "/"
                    calcul7c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul7c.total.Text = "/"
                    calcul7c.total.Enabled = False
                End If
                ' Prefixes are applied only to rows in use, as in the other forms.
                If chiffremultiple = 1 Then
                    calcul7c.m1.Text = nombrechiffre & " x"
                    calcul7c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul7c.m3.Text = nombrechiffre & " x"
                        calcul7c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul7c.m5.Text = nombrechiffre & " x"
                        calcul7c.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' No placement snapped, so the piece returns to triangle46_1's position. Exits taken
        ' earlier have already done the same and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_2.Top = triangle46_1.Top
            triangle46_2.Left = triangle46_1.Left
        End If
        ' The counter goes up once per successful drop, however many exercise rows were filled,
        ' and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
