' Decides where the draggable piece triangle17_2 lands when a mouse button is released over it,
' then sets up the arithmetic for the edges it joins. The handler tries three snap positions in a
' fixed order: right of a piece already placed on Panel1, then left of one, then below one. Each
' snap is followed by exact-position checks for the other neighbours, and the drop is refused if a
' placed even-suffix piece already holds the spot. A neighbour is accepted only if couleur, read
' after calling couleur_triangle with the name in couleur1, has an allowed value. Its number is
' read back after calling chiffrage with the name in chiffre. A refused drop returns triangle17_2
' to triangle17_1's position and leaves through fintriangle; an accepted drop opens a calculseul
' form, pairs each matched neighbour's number with this piece's fixed numbers, and raises the
' counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle17_2. Its whole result is side effects:
    ''' the piece's Top, Left and Enabled state, the shared flag and number fields, the compteur
    ''' counter, and possibly a new calculseul form.
    ''' </summary>
    Private Sub triangle17_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_2.MouseUpEvent

        If e.button = 2 Then
            ' A right-button release hides triangle17_2 and shows triangle17_3 in front of the
            ' other panel controls. The checks below do not run after a right release.
            triangle17_2.Visible = False
            triangle17_3.Visible = True
            triangle17_3.BringToFront()
            Exit Sub

        End If

        ' Every release other than a right release goes on to the placement checks below. Only
        ' button 1 also clears _mouseDown, so another button still runs the checks with _mouseDown
        ' left as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These nine flags record, for each attempt, which neighbours were found. trg1, trg2 and
        ' trg3 mark a successful snap for the first, second and third attempt, and the trd and trh
        ' flags with the same number mark the two further neighbours matched after that snap. They
        ' are reset on every release so that results from an earlier drop cannot carry into this
        ' one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers of this piece, and each is paired with the number read from
        ' the neighbour that joins it. In the first attempt the snapped-to piece's d number meets
        ' chiffre1g = 2, the right neighbour's g number meets chiffre1d = 5 and the upper
        ' neighbour's b number meets chiffre1h = 4.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 4

        ' First attempt: look among rows 1 to 61, suffixes _1, _3 and _5, for a placed piece that
        ' triangle17_2 sits just to the right of. Enabled = False marks a piece as placed, as this
        ' handler itself sets on a snap. Each candidate name is matched by scanning all of
        ' Panel1.Controls, so one pass does 61 x 3 full scans.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The drop counts only while triangle17_2's top is above socle1's top by
                        ' at least one triangle1_1 height. A drop lower than that skips every snap
                        ' test in this attempt and in the other two.
                        If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 keeps everything after the eight letters of
                            ' "triangle", so triangle12_3 gives coul12_3d. A length of 12 only
                            ' needs to exceed the suffix. couleur_triangle is called for every
                            ' placed odd piece, whether it is near the drop or not.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: within 10 pixels either way of the spot 30 pixels right
                            ' of ctrl, at the same top. Example: with ctrl at Left 100, Top 200, a
                            ' drop at Left 137, Top 195 gives differences of 7 and -5, both inside
                            ' ±10, so the piece snaps to Left 130, Top 200.
                            If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left + 30) <= 10 And triangle17_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The snapped-to piece's d entry is accepted only with couleur 1
                                ' or 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given its name through chiffre, and its d
                                    ' result is read back from chiffred, so chiffre must be set
                                    ' before the call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle17_2.Top = ctrl.Top
                                    triangle17_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so the same scans
                                    ' see it when other pieces are dropped later. The loops keep
                                    ' running after a snap, so the remaining pieces are tested
                                    ' against the new position.
                                    triangle17_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A nearby piece with the wrong couleur refuses the drop
                                    ' outright. The second and third attempts are not tried, and
                                    ' neither the counter nor the form is touched.
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    GoTo fintriangle
                                End If

                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' With the piece snapped, look for a placed odd piece exactly 30 pixels to its right at
        ' the same top. Exact equality works here because the snap copied Top and Left from ctrl.
        ' If no piece is at that spot, trd1 simply stays 0.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour's g entry is the one checked, and its
                                ' number is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_2.Left + 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                    ' A right neighbour with a couleur other than 3 or 4 undoes
                                    ' the snap. The piece returns to triangle17_1's position and
                                    ' is enabled again, since the snap above had disabled it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        GoTo fintriangle
                                    End If

                                End If

                            End If


                        End If

                    Next
                Next

            Next

        End If
        ' This is the same kind of search, for a placed odd piece 53 pixels above at the same
        ' left. Its b entry must have couleur 2 or 4; a match stores its number in chiffre4b and
        ' sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A mismatch above cancels the whole placement even if the
                                        ' right neighbour already matched and set trd1.
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        GoTo fintriangle
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next

            Next

        End If

        ' Occupancy check: a placed piece with suffix _2, _4 or _6 at exactly the same Top and
        ' Left means the spot is taken, so the drop is refused. triangle17_2 has an even suffix
        ' and, once snapped, is disabled at this very position, which is why its own name is
        ' excluded. This check runs whether or not the first attempt snapped.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                ' Enabled is set to True both before and after the move. Either
                                ' assignment undoes the disable done by the snap.
                                triangle17_2.Enabled = True
                                triangle17_2.Top = triangle17_1.Top
                                triangle17_2.Left = triangle17_1.Left
                                triangle17_2.Enabled = True
                                GoTo fintriangle
                            End If

                        End If

                    End If
                Next
            Next


        Next
        ' Only a successful first attempt opens a calculseul form here. Timer2 is started and
        ' valide.Text is set to "1" at that moment, before the form's fields are filled.
        If trg1 = 1 Then
            Dim calcul As New calculseul()

            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. Cases 2 and 4 put whichever value compares greater first:
            ' chiffre2d = 3 with chiffre1g = 2 shows 3 and 2, while chiffre2d = 1 shows 2 and 1.
            ' Any operation outside 1 to 4 leaves this row's numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Rnd = 0.3 gives
                ' Int(1.6) = 1, and Rnd = 0.7 gives Int(2.4) = 2. For multiplication this only
                ' decides which factor is written first. Randomize reseeds from the system timer
                ' each time it is called.
                Randomize()
                Mul = Int(2 * Rnd() + 1)
                If Mul = 1 Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction; with equal values the
                ' else branch writes the same number twice anyway.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row exists only if a right-hand neighbour matched. It pairs that
            ' neighbour's chiffre3g with chiffre1d = 5, using the same ordering rules as the first
            ' row.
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
                    Mul = Int(2 * Rnd() + 1)
                    If Mul = 1 Then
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
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h = 4.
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
                    Mul = Int(2 * Rnd() + 1)
                    If Mul = 1 Then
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
            ' A missing neighbour's row is shown as "/" and its result box is disabled, so answers
            ' are only asked for rows that exist. The first row is never blanked here because trg1
            ' is 1.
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

            ' total is blanked only when neither extra row exists, so a lone first row leaves
            ' total disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by " x"
            ' before both operands. Rows shown as "/" get no such text.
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
        ' Second attempt, tried only when the first attempt found no piece to snap beside. It
        ' looks for the spot 30 pixels left of a placed odd piece, whose g entry must have couleur
        ' 3 or 4 and whose number goes into chiffre2g. gauche is set to 1 only in this attempt.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Window example: with ctrl at Left 100, Top 200, a drop at Left
                                ' 65, Top 208 gives 65 - 70 = -5 and 208 - 200 = 8, both within
                                ' ±10, so the piece snaps to Left 70, Top 200.
                                If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left - 30) <= 10 And triangle17_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_2.Top = ctrl.Top
                                        ' Left is set to exactly ctrl.Left - 30, and the
                                        ' exact-equality checks that follow measure from this
                                        ' value.
                                        triangle17_2.Left = ctrl.Left - 30

                                        triangle17_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        ' As in the first attempt, a wrong couleur at the snap
                                        ' spot ends the handler, so the third attempt is not tried
                                        ' either.
                                        GoTo fintriangle
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' After snapping left of ctrl, ctrl sits 30 pixels to the right, so the further
            ' neighbour is looked for 30 pixels to the left. Its d entry must have couleur 1 or 4,
            ' and its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            GoTo fintriangle
                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next

                Next
            End If
            ' The upper-neighbour check is the same as in the first attempt: 53 pixels above, b
            ' entry with couleur 2 or 4, and the number in chiffre4b, the same field the first
            ' attempt uses.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            GoTo fintriangle
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next

            End If
            ' The occupancy refusal is repeated because this attempt may have moved the piece
            ' since the first check ran.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                    triangle17_2.Enabled = True
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True

                                    GoTo fintriangle
                                End If


                            End If

                        End If
                    Next
                Next

            Next
            ' Form filling mirrors the first attempt with the sides swapped. Row one pairs
            ' chiffre2g with chiffre1d = 5, row two pairs chiffre3d with chiffre1g = 2, and row
            ' three pairs chiffre4b with chiffre1h = 4.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                    Mul = Int(2 * Rnd() + 1)
                    If Mul = 1 Then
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
                        Mul = Int(2 * Rnd() + 1)
                        If Mul = 1 Then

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
                        Mul = Int(2 * Rnd() + 1)
                        If Mul = 1 Then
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
                ' Blanking of the missing rows and of total follows only this attempt's trd2 and
                ' trh2 flags.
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

                ' The prefix text follows the same rule as the first attempt, keyed on trd2 and
                ' trh2.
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
        ' Third attempt, tried only when neither side snap found a piece. It snaps 53 pixels below
        ' a placed odd piece and accepts that piece's b entry only with couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Window example: with ctrl at Top 100, Left 60, a drop at Top
                                ' 160, Left 55 gives 160 - 100 - 53 = 7 and 55 - 60 = -5, so the
                                ' piece snaps to Top 153, Left 60.
                                If triangle17_2.Top - ctrl.Top - 53 <= 10 And triangle17_2.Top - ctrl.Top - 53 >= -10 And triangle17_2.Left - ctrl.Left <= 10 And triangle17_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Top is set to exactly 53 below ctrl, the same offset the
                                        ' upper-neighbour checks of the first two attempts use.
                                        triangle17_2.Top = ctrl.Top + 53
                                        triangle17_2.Left = ctrl.Left
                                        triangle17_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        GoTo fintriangle
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Below a piece, both side neighbours are looked for. The one 30 pixels left must
            ' offer a d entry with couleur 1 or 4, stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            GoTo fintriangle
                                        End If

                                    End If

                                End If


                            End If

                        Next
                    Next

                Next
            End If
            ' The one 30 pixels right must offer a g entry with couleur 3 or 4, stored in
            ' chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_2.Left + 30 = ctrl3.Left And triangle17_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            GoTo fintriangle
                                        End If

                                    End If

                                End If
                            End If

                        Next
                    Next

                Next

            End If
            ' Occupancy refusal again, for the position chosen by this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                    triangle17_2.Enabled = True
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True
                                    GoTo fintriangle
                                End If

                            End If

                        End If
                    Next
                Next


            Next
            ' Row one pairs the upper piece's chiffre2b with chiffre1h = 4, row two pairs the left
            ' neighbour's chiffre3d with chiffre1g = 2, and row three pairs the right neighbour's
            ' chiffre4g with chiffre1d = 5.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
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
                    Mul = Int(2 * Rnd() + 1)
                    If Mul = 1 Then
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
                        Mul = Int(2 * Rnd() + 1)
                        If Mul = 1 Then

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
                        Mul = Int(2 * Rnd() + 1)
                        If Mul = 1 Then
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
                ' Missing side neighbours are blanked by this attempt's trd3 and trh3 flags, the
                ' same way as in the other attempts.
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
        ' No attempt snapped, so the piece is put back onto triangle17_1's position. No snap in
        ' this handler disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_2.Top = triangle17_1.Top
            triangle17_2.Left = triangle17_1.Left
        End If
        ' Each accepted placement adds one to compteurtriangle and shows the new value in
        ' compteur. Refused drops jump to fintriangle and skip this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
' Every refusal jumps here, skipping any later checks, the return-to-start fallback and the
' counter.
fintriangle:


    End Sub

End Class
