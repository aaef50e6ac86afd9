' Handles the release of the draggable triangle piece triangle32_6 on a board of triangle controls
' in Panel1, and decides whether the piece may stay where it was dropped. A right-click swaps it
' for triangle32_1. Any other release tries three snap positions in a fixed order: 30 pixels right
' of a placed odd-suffixed piece, 30 pixels left of one, then 53 pixels below one. Each snap and
' each further side check compares colour codes from couleur_triangle and reads values from
' chiffrage. A colour mismatch, or landing exactly on a placed even-suffixed piece, sends the
' piece back to triangle32_1's position and ends the handler. A successful snap opens a new
' calculseul form with one arithmetic row per matched side, using the shared operation setting,
' and increments the placed-piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle32_6. All the flags, operands and loop variables it
    ''' uses are not declared here, so they keep their values between releases. That is why the
    ''' handler resets them before scanning. The Exit Sub branches leave the piece moved back but
    ''' skip the calculation form and the counter.
    ''' </summary>
    Private Sub triangle32_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_6.MouseUpEvent
        ' A right-click swaps in triangle32_1. The handler leaves here, so the placement checks
        ' below do not run after a right-click.
        If e.button = 2 Then
            triangle32_6.Visible = False
            triangle32_1.Visible = True
            ' Bringing triangle32_1 to the front of the z-order keeps the swapped-in piece from
            ' being drawn behind other controls in the panel.
            triangle32_1.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag. Any other button value that is not 2 leaves
        ' _mouseDown as it was but still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record the result of this release. trg1, trg2 and trg3 mark which of
        ' the three snap attempts succeeded. trd and trh with the same number mark whether the
        ' second and third sides of that attempt matched too. They must start at 0, or a result
        ' from an earlier release would open rows or take branches it should not.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' chiffre1g, chiffre1d and chiffre1h start at 1 on every release. They supply the second
        ' operand of the calculation rows filled in further down.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1
        ' First attempt: snap to the right of a placed piece. The candidate names use indices 1 to
        ' 61 and the odd suffixes 1, 3 and 5, for example a = 12 and b = 3 give "triangle12_3".
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is compared with every control in Panel1. A name with no
                ' matching control simply yields nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. The drop must also be
                        ' higher than socle1.Top minus triangle1_1.Height; for example, with
                        ' socle1.Top = 500 and a height of 60, only a Top below 440 is considered.
                        If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 cuts off the eight letters "triangle" and keeps
                            ' the index suffix. "triangle12_3" therefore becomes "coul12_3d", the
                            ' key for that piece's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 set, and its answer is read
                            ' from couleur just below. It is called for every disabled candidate,
                            ' before the position test.
                            couleur_triangle()
                            ' Tolerance window of 10 pixels each way around the spot 30 pixels
                            ' right of the candidate. With ctrl.Left = 200 the target is 230: a
                            ' drop at Left 238 gives 8 and passes, while 241 gives 11 and fails.
                            ' Top must likewise lie within 10 of ctrl.Top.
                            If (triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10) And (triangle32_6.Left - (ctrl.Left + 30) <= 10 And triangle32_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Code 4 appears in every accepted set in this handler (2 or 4
                                ' here, 1 or 4 and 3 or 4 elsewhere), so a side with code 4
                                ' matches any neighbour.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same side key through chiffre, and
                                    ' its value is read back from chiffred for the first row of
                                    ' the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is required, because the
                                    ' neighbour and overlap checks that follow compare positions
                                    ' with plain equality and no tolerance.
                                    triangle32_6.Top = ctrl.Top
                                    triangle32_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same marker
                                    ' these loops test on other pieces. The scan keeps running
                                    ' after a snap, so any later candidates are tested against the
                                    ' snapped position.
                                    triangle32_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle32_1's
                                    ' position. Enabled has not been changed yet on this path, so
                                    ' nothing needs restoring before leaving.
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next ctrl


            Next b
        Next a

        ' Second side of the first attempt: the piece now sitting exactly 30 pixels to the right.
        ' No tolerance and no height test apply here, because the position was already snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour on the right touches with its g side, so the g key
                                ' is built for it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact match required, for example a snapped Left of 230 and Top
                                ' of 300 look for a placed piece at Left 260 and Top 300.
                                If triangle32_6.Left + 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of the second
                                        ' calculation row when trd1 is set.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after the snap must also re-enable the piece,
                                        ' since the snap disabled it. The operands already stored
                                        ' stay in their fields but no form is opened.
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl2

                Next d
            Next c
        End If


        ' Third side of the first attempt: a placed piece exactly 53 pixels above, at the same
        ' Left, touching with its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example a snapped Top of 300 and Left of 230 look for a
                                ' placed piece at Top 247 and Left 230.
                                If triangle32_6.Top - 53 = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        triangle32_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If



                            End If

                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap check against placed pieces with the even suffixes 2, 4 and 6. It runs whether
        ' or not the first attempt snapped, and before any form is created, so a rejected spot
        ' never opens a calculation or counts.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle32_6 itself is among the names scanned, since 32 is within 1
                            ' to 61 and 6 is an even suffix. After a snap it is disabled and sits
                            ' at its own position, so without the name test it would always match
                            ' itself.
                            If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                ' Landing exactly on another piece is rejected: the piece is
                                ' re-enabled, sent back to triangle32_1's position, and the
                                ' handler ends.
                                triangle32_6.Enabled = True
                                triangle32_6.Top = triangle32_1.Top
                                triangle32_6.Left = triangle32_1.Left
                                triangle32_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4

            Next i
        Next h


        ' Builds the calculation form for the first attempt. The anchor side always fills row 1,
        ' and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful snap. Show does not block,
            ' so the fields are filled in after the form is already displayed.
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation values 1 to 4 map to the signs +, -, x and :. Addition keeps a fixed
            ' order, with the anchor's value first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the greater of the two, as judged by >, goes first. With
                ' chiffre2d = 3 and chiffre1g = 7 the row reads 7 - 3. Equal values take the Else
                ' branch, which gives the same text either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so 2 * Rnd() + 1 lies between 1 and 3 and Int gives 1 or 2. For
                ' example, Rnd() = 0.7 gives 2.4, which becomes 2 and swaps the operands.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It uses chiffre3g, read
            ' from that neighbour, paired with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' Order is fixed for addition, as in row 1.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger of the pair is placed first, as in row 1.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' The operand order is randomised on its own for this row, so rows of one form
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"


                ElseIf operation = 4 Then
                    ' Division, larger first, as in row 1.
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

            ' Row 3 is filled only when the piece above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction.
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    ' Independent coin flip for this row's operand order.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"


                ElseIf operation = 4 Then
                    ' Division, larger first.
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

            ' A missing second side shows "/" in all three fields of row 2 and disables its result
            ' box, so no answer can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' Same placeholder treatment for a missing third side.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing, meaning a single-row
            ' calculation has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple set, each operand label gets a multiplier prefix; nombrechiffre
            ' = 3 gives "3 x". m3 to m6 are labelled only for the rows that exist.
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

        ' Second attempt, tried only when the first did not snap: place the piece 30 pixels to the
        ' left of a placed piece, whose g side it touches.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height conditions as the first attempt.
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then


                                ' Key for the candidate's g side, built from its index suffix as
                                ' before.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target is ctrl.Left - 30, so with ctrl.Left = 200 a
                                ' drop between Left 160 and 180 passes, with Top within 10 of
                                ' ctrl.Top.
                                If (triangle32_6.Top - ctrl.Top <= 10 And triangle32_6.Top - ctrl.Top >= -10) And (triangle32_6.Left - (ctrl.Left - 30) <= 10 And triangle32_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of row 1 for this
                                        ' attempt.
                                        chiffre2g = chiffreg
                                        triangle32_6.Top = ctrl.Top
                                        triangle32_6.Left = ctrl.Left - 30
                                        triangle32_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and is not cleared anywhere in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        ' A mismatch before any snap leaves Enabled untouched, so
                                        ' only the position is restored.
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next ctrl


                Next b
            Next a

            ' Second side of this attempt: a placed piece exactly 30 pixels further left, touching
            ' with its d side.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example a snapped Left of 170 looks for a placed piece
                                    ' at Left 140 with the same Top.
                                    If triangle32_6.Left - 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2

                    Next d
                Next c


            End If
            ' Third side: a placed piece 53 pixels above with the same Left, checked by its b code
            ' exactly as in the first attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle32_6.Top - 53 = ctrl3.Top And triangle32_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is the same field the first attempt uses;
                                            ' only one attempt can snap per release, so the two
                                            ' never clash.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap rejection as in the first attempt, run before this attempt's form is
            ' built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The name test keeps the disabled, snapped piece from matching
                                ' itself.
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    triangle32_6.Enabled = True
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' Calculation form for the second attempt: row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for subtraction.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order, from the same 1-or-2 draw as in the first attempt.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then
                    ' Division, larger first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If
                ' Row 2 exists only when the left-hand neighbour's d side matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' Independent coin flip for row 2.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        ' Division, larger first.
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
                ' Row 3 exists only when the piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        ' Independent coin flip for row 3.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        ' Division, larger first.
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

                ' Missing rows get "/" placeholders and disabled result boxes, as in the first
                ' attempt.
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
                ' Total disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier labels, limited to the rows that are present.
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

        ' Third attempt, tried only when neither horizontal snap happened: place the piece 53
        ' pixels below a placed piece, touching that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' Same placed-piece and height conditions as before.
                            If ctrl.Enabled = False And triangle32_6.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is ctrl.Top + 53 with the same Left. With ctrl.Top =
                                ' 200 the target is 253; a drop at Top 260 gives 7 and passes,
                                ' while 265 gives 12 and fails.
                                If (triangle32_6.Top - ctrl.Top - 53 <= 10 And triangle32_6.Top - ctrl.Top - 53 >= -10) And (triangle32_6.Left - ctrl.Left <= 10 And triangle32_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes row 1's first operand for this
                                        ' attempt.
                                        chiffre2b = chiffreb
                                        ' Exact snap, so the side checks below can use plain
                                        ' equality.
                                        triangle32_6.Top = ctrl.Top + 53
                                        triangle32_6.Left = ctrl.Left
                                        triangle32_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch before any snap leaves Enabled untouched, so
                                        ' only the position is restored.
                                        triangle32_6.Top = triangle32_1.Top
                                        triangle32_6.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl


                Next b
            Next a

            ' Second side: a placed piece exactly 30 pixels to the left, touching with its d side.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example a snapped Left of 200 looks for a placed piece
                                    ' at Left 170 with the same Top.
                                    If triangle32_6.Left - 30 = ctrl2.Left And triangle32_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl2

                    Next d
                Next c


            End If
            ' Third side: a placed piece exactly 30 pixels to the right, touching with its g side.
            ' In this attempt the third row comes from the right-hand neighbour, not from a piece
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: a snapped Left of 200 looks for a placed piece at
                                    ' Left 230 with the same Top.
                                    If triangle32_6.Left + 30 = ctrl3.Left And triangle32_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g feeds row 3 of this attempt only.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle32_6.Top = triangle32_1.Top
                                            triangle32_6.Left = triangle32_1.Left
                                            triangle32_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap rejection as in the other attempts, run before the form is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                ' The name test keeps the snapped piece from matching itself.
                                If triangle32_6.Top = ctrl4.Top And triangle32_6.Left = ctrl4.Left And ctrl4.Name <> "triangle32_6" Then
                                    triangle32_6.Enabled = True
                                    triangle32_6.Top = triangle32_1.Top
                                    triangle32_6.Left = triangle32_1.Left
                                    triangle32_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4

                Next i
            Next h

            ' Calculation form for the third attempt: row 1 pairs chiffre2b with chiffre1h, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for subtraction.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order for row 1.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then
                    ' Division, larger first.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If
                ' Row 2 exists only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        ' Independent coin flip for row 2.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        ' Division, larger first.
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

                ' Row 3 exists only when the right-hand neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first.
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        ' Independent coin flip for row 3.
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        ' Division, larger first.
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

                ' Missing rows get "/" placeholders and disabled result boxes.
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
                ' Total disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier labels, limited to the rows that are present.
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

        ' None of the three attempts snapped, so the piece returns to triangle32_1's position. It
        ' was never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_6.Top = triangle32_1.Top
            triangle32_6.Left = triangle32_1.Left
        End If

        ' The counter goes up by one per accepted placement; compteurtriangle = 4 becomes 5, and
        ' the compteur label shows 5. The rejection paths all leave through Exit Sub before this
        ' point, so they never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
