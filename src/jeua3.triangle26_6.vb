' Handles the mouse release on the draggable triangle piece triangle26_6 in Panel1: it snaps the
' piece against an already placed piece and then builds an arithmetic exercise from the numbers on
' the touching sides. The piece carries three fixed side numbers and tries three placements in
' turn: to the right of a placed piece, to its left, then below it. Each placement then checks the
' other two neighbours at exact offsets of 30 pixels sideways and 53 pixels vertically. Colours
' and side numbers come from couleur_triangle and chiffrage through shared form fields: couleur1
' and chiffre are set just before each call, and couleur, chiffred, chiffreg or chiffreb are read
' right after. A successful placement opens a calculseul form with up to three operand rows and
' raises the counter; a failed one sends the piece back to triangle26_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pieces are found only by the name pattern triangleN_M and compared by their Left and Top
    ''' pixel values; being placed is marked by Enabled = False.
    ''' </summary>
    Private Sub triangle26_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_6.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and shows triangle26_1 on top instead.
        ' The handler leaves here, so the rest of the handler does not run afterwards.
        If e.button = 2 Then
            triangle26_6.Visible = False
            triangle26_1.Visible = True
            triangle26_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, but any button other than 2 still runs the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags record, for attempts 1 to 3, whether the piece snapped and
        ' whether the side and vertical neighbours matched. They must start at 0 because later
        ' blocks test them to choose the next attempt and the form rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's g, d and h sides; each is paired with the number on the
        ' touching side of a neighbour when the exercise is built.
        chiffre1g = 8
        chiffre1d = 4
        chiffre1h = 5
        ' First attempt. Every name from triangle1_1 to triangle61_5 with odd suffix 1, 3 or 5 is
        ' built, 183 names in all, and each name is compared against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces are candidates, and only while the dropped
                        ' piece's top lies more than one triangle1_1 height above socle1's top; a
                        ' drop lower than that never snaps in any of the three attempts.
                        If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle26_1 gives coul26_1d, naming the d side of that candidate;
                            ' couleur is tested right after couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece snaps when its top is within 10 pixels of the candidate's
                            ' top and its left is within 10 pixels of the candidate's left plus
                            ' 30, the slot just to the right. Example: with a candidate at top
                            ' 100, left 200 and the piece dropped at 107, 238, the differences are
                            ' 7 and 8, so the piece snaps to 100, 230.
                            If triangle26_6.Top - ctrl.Top <= 10 And triangle26_6.Top - ctrl.Top >= -10 And triangle26_6.Left - (ctrl.Left + 30) <= 10 And triangle26_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 2 or 4 on the candidate's d side accepts the join; any
                                ' other colour sends the piece back and ends the handler with no
                                ' form and no count.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre must name the same side before chiffrage runs,
                                    ' because the d-side number is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot is required because the neighbour
                                    ' and overlap checks below use exact equality, not the
                                    ' 10-pixel tolerance.
                                    triangle26_6.Top = ctrl.Top
                                    triangle26_6.Left = ctrl.Left + 30
                                    triangle26_6.Enabled = False
                                    ' trg1 = 1 enables the neighbour checks and the exercise form,
                                    ' and it keeps the second and third attempts from running.
                                    trg1 = 1


                                Else
                                    ' A wrong colour returns the piece to triangle26_1's position
                                    ' and stops here.
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour: a placed piece exactly 30 pixels to the right at the same top must
        ' show colour 1 or 4 on its g side, which meets this piece's d number. If there is no such
        ' piece, trd1 stays 0 and row 2 stays empty.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The same name trick now names the neighbour's g side, for
                                ' example coul27_3g for triangle27_3.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle26_6.Left + 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        ' Re-enabled because the first scan disabled it; left
                                        ' disabled, the piece would be treated as placed by the
                                        ' scans that test Enabled = False.
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Vertical neighbour: a placed piece whose top is exactly 53 pixels higher at the same
        ' left must show colour 3 or 4 on its b side, which meets this piece's h number.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle26_6.Top - 53 = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        ' The b-side number arrives in chiffreb and is kept in
                                        ' chiffre4b for row 3.
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over even suffixes 2, 4 and 6: another placed piece at exactly the same
        ' top and left undoes the drop. The name test is needed because triangle26_6 is in this
        ' range and has just been disabled, so without it the piece would always collide with
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                triangle26_6.Enabled = True
                                triangle26_6.Top = triangle26_1.Top
                                triangle26_6.Left = triangle26_1.Left
                                triangle26_6.Enabled = True


                                ' Leaving here skips the form and the counter, even though trg1 is
                                ' already 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Row 1 pairs the candidate's d number with this piece's g number, row 2 the right
        ' neighbour's g with this piece's d, and row 3 the upper neighbour's b with this piece's
        ' h.
        If trg1 = 1 Then
            ' A new calculseul is created and shown on each successful drop, and its boxes are
            ' filled after Show.
            Dim calcul_seul = New calculseul()
            calcul_seul.Show()
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :; any other
            ' value leaves row 1 as calculseul sets it.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, and a tie puts this piece's own number
                ' first. Example: chiffre2d 3 and chiffre1g 8 give 8 - 3.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or 2, which
                ' picks the operand order at random. Randomize without an argument reseeds from
                ' the system timer.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If

                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the right neighbour matched, with the same ordering rules
            ' as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g

                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only when the vertical neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b

                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b

                    End If
                    calcul_seul.signe3.Text = ":"

                End If
            End If

            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled so it takes no input.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is also set to "/" and disabled, so only row 1
            ' remains.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix label built from
            ' nombrechiffre; for example 10 gives "10 x". Labels m3 to m6 follow their rows'
            ' flags.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If



        ' Second attempt, run only if the first did not snap. The scan is the same, but the piece
        ' snaps to the slot 30 pixels left of a placed piece, and that piece's g side must show
        ' colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is the candidate's left minus 30. Example: with
                                ' a candidate at top 100, left 200 and the piece at 96, 165, the
                                ' differences are -4 and -5, so the piece snaps to 100, 170.
                                If triangle26_6.Top - ctrl.Top <= 10 And triangle26_6.Top - ctrl.Top >= -10 And triangle26_6.Left - (ctrl.Left - 30) <= 10 And triangle26_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_6.Top = ctrl.Top
                                        triangle26_6.Left = ctrl.Left - 30
                                        triangle26_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-side placement.
                                        gauche = 1


                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed piece exactly 30 pixels to the left at the same top
            ' must show colour 2 or 4 on its d side, which meets this piece's g number.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_6.Left - 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            ' Re-enabled because the snap in this attempt disabled
                                            ' it.
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The vertical neighbour test is the same as in the first attempt and also stores into
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle26_6.Top - 53 = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same self-excluding overlap check as the first attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the candidate's g number with this piece's d number, row 2 the left
            ' neighbour's d with this piece's g, and row 3 the upper neighbour's b with this
            ' piece's h.
            If trg2 = 1 Then
                Dim calcul_seul = New calculseul()
                calcul_seul.Show()
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g

                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b

                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b

                        End If
                        calcul_seul.signe3.Text = ":"

                    End If
                End If

                ' Rows for unmatched neighbours are blanked and disabled just as in the first
                ' attempt.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If

                ' Multiplier labels follow trd2 and trh2 here.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only if neither side placement snapped: the piece snaps 53 pixels
        ' below a placed piece, whose b side must show colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both top minus candidate top minus 53 and left minus candidate
                                ' left must lie within -10 to 10. Example: with a candidate at top
                                ' 100, left 200 and the piece at 160, 195, the values are 7 and
                                ' -5, so the piece snaps to 153, 200.
                                If triangle26_6.Top - ctrl.Top - 53 <= 10 And triangle26_6.Top - ctrl.Top - 53 >= -10 And triangle26_6.Left - ctrl.Left <= 10 And triangle26_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle26_6.Top = ctrl.Top + 53
                                        triangle26_6.Left = ctrl.Left
                                        triangle26_6.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this attempt the side neighbours fill rows 2 and 3: the piece exactly 30 pixels
            ' to the left must show colour 2 or 4 on its d side and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_6.Left - 30 = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece exactly 30 pixels to the right must show colour 1 or 4 on its g side. It
            ' sets trh3, so this side neighbour goes into row 3, not a vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle26_6.Left + 30 = ctrl3.Left And triangle26_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same self-excluding overlap check as the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left And ctrl4.Name <> "triangle26_6" Then
                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the candidate's b number with this piece's h number, row 2 the left
            ' neighbour's d with this piece's g, and row 3 the right neighbour's g (chiffre4g)
            ' with this piece's d.
            If trg3 = 1 Then
                Dim calcul_seul = New calculseul()
                calcul_seul.Show()
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2b
                    calcul_seul.chiffre2.Text = chiffre1h
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b

                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b

                    End If
                    calcul_seul.signe1.Text = ":"

                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d

                        End If
                        calcul_seul.signe2.Text = ":"

                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4g
                        calcul_seul.chiffre6.Text = chiffre1d
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g

                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g

                        End If
                        calcul_seul.signe3.Text = ":"

                    End If
                End If

                ' Rows for unmatched neighbours are blanked and disabled as in the other attempts.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                ' Multiplier labels follow trd3 and trh3 here.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No attempt snapped, which includes a drop too low for any candidate to qualify, so the
        ' piece returns to triangle26_1's position. Rejected joins leave earlier and do their own
        ' reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_6.Top = triangle26_1.Top
            triangle26_6.Left = triangle26_1.Left
        End If
        ' A flag can still be set here only when a placement finished without being rejected, and
        ' at most one attempt can set one. So each successful drop adds exactly one to
        ' compteurtriangle, which is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
