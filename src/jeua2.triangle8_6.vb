Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle8_6; e.button holds the released button, which is
    ''' compared with 2 and 1 below.
    ''' </summary>
    Private Sub triangle8_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_6.MouseUpEvent
        ' There is one form variable per placement attempt, and only the attempt that snaps
        ' creates and shows its form, so at most one calculseul window opens per release.
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        Dim calculseul4 As calculseul

        ' Button 2 swaps this piece for triangle8_1 and brings that one to the front. The handler
        ' exits, so the placement logic below does not run.
        If e.button = 2 Then
            triangle8_6.Visible = False
            triangle8_1.Visible = True
            triangle8_1.BringToFront()
            Exit Sub
        End If
        ' A button-1 release clears _mouseDown; any button other than 2 still falls through to the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every outcome flag must start at zero, because the later branches and the final counter
        ' test read them. The trg flags record which of the three attempts snapped the piece, and
        ' the trd and trh flags with the same number record whether a second and a third neighbour
        ' were found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers this piece carries. chiffre1g pairs with a neighbour 30 px
        ' to the left, chiffre1d with one 30 px to the right, and chiffre1h with one 53 px above.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 2

        ' First attempt: place this piece directly to the right of a placed piece. Only the
        ' odd-numbered names triangle1_1 to triangle61_5 are generated, and for each of those 183
        ' names every control in Panel1 is compared by name.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The code treats a disabled control as already placed, matching how a
                        ' snap disables this piece below. The height test allows a snap only while
                        ' this piece's top is more than one triangle1_1 height above socle1's top.
                        ' For example, with socle1.Top 500 and a height of 53, the piece's Top
                        ' must be below 447.
                        If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character prefix "triangle", so
                            ' "triangle12_3" becomes "coul12_3d"; the suffix selects which side of
                            ' the placed piece is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 has to be set
                            ' first.
                            couleur_triangle()
                            ' The piece must lie within 10 px each way of the spot 30 px right of
                            ' ctrl. With ctrl at Left 100, Top 200, a piece at Left 135, Top 195
                            ' gives differences of 5 and -5, so it snaps to Left 130, Top 200.
                            If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - (ctrl.Left + 30) <= 10 And triangle8_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a neighbour on this side. Any other
                                ' value sends the piece home and ends the handler, with no form
                                ' and no count.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage runs, and chiffred is read
                                    ' after it; the value is kept in chiffre2d, which the form
                                    ' code reads later.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters, because the neighbour
                                    ' and overlap scans below compare positions with = rather than
                                    ' with a tolerance.
                                    triangle8_6.Top = ctrl.Top
                                    triangle8_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed; this is why the
                                    ' overlap scans exclude triangle8_6 by name.
                                    triangle8_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle8_1's position serves as this piece's home
                                    ' throughout the handler.
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' This is the second neighbour for attempt 1: a placed odd-numbered piece at the same Top,
        ' exactly 30 px to the right, checked on its g side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Only an exact match counts here. For example, with this piece at
                                ' Left 130, the neighbour must have Left 160.
                                If triangle8_6.Left + 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                    ' couleur 1 or 4 accepts the neighbour. Otherwise the piece,
                                    ' already snapped and disabled, is re-enabled and sent home so
                                    ' it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 alone decides whether row 2 of the form is filled
                                        ' or blanked with "/".
                                        trd1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' This is the third neighbour for attempt 1: a placed piece exactly 53 px above at the
        ' same Left, checked on its b side and accepted for couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' The overlap check scans the even-numbered controls (suffix 2, 4 or 6) and runs whether
        ' or not attempt 1 snapped. It compares exact coordinates, so it only catches a placed
        ' piece sitting on precisely the same spot.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips this piece itself, which after a snap is
                            ' disabled at exactly this position and would otherwise always match.
                            If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                ' The placement is rejected here, before any form is created, so
                                ' no calculseul window opens and compteurtriangle is not raised.
                                triangle8_6.Enabled = True
                                triangle8_6.Top = triangle8_1.Top
                                triangle8_6.Left = triangle8_1.Left
                                triangle8_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' This builds the exercise form for attempt 1. It is shown before its labels are filled,
        ' and each row pairs a neighbour's side value with this piece's matching value.
        If trg1 = 1 Then
            calculseul2 = New calculseul
            calculseul2.Show()
            ' operation picks the sign: 1 adds in a fixed order, 2 and 4 put the larger number
            ' first, and 3 multiplies in a random order.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first; on a tie the Else branch runs and shows the same
                ' two numbers anyway. For example, chiffre2d 3 and chiffre1g 1 give "3 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1
                ' or 2. Rnd 0.3 gives Int(1.6) = 1 and Rnd 0.7 gives Int(2.4) = 2, which chooses
                ' which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's value with chiffre1d, under the same
            ' operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the value from the piece above with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4b
                    calculseul2.chiffre6.Text = chiffre1h
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                    Else
                        calculseul2.chiffre5.Text = chiffre1h
                        calculseul2.chiffre6.Text = chiffre4b
                    End If
                    calculseul2.signe3.Text = "x"
                ElseIf operation = 4 Then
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

            ' A missing neighbour has its row blanked with "/" and its result box disabled, so
            ' only rows that exist can be answered.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' total is blanked and disabled only when rows 2 and 3 are both missing; if at least
            ' one extra row exists, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand label gets nombrechiffre followed by
            ' " x". m1 and m2 belong to row 1, which always exists at this point, while m3 to m6
            ' follow trd1 and trh1.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only if attempt 1 did not snap. It places this piece directly to
        ' the left of a placed piece, using that piece's g side with couleur 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 px left of ctrl, with the same 10 px
                                ' tolerance. For example, ctrl at Left 100 gives a target of Left
                                ' 70, accepted from 60 to 80.
                                If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - (ctrl.Left - 30) <= 10 And triangle8_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_6.Top = ctrl.Top
                                        triangle8_6.Left = ctrl.Left - 30
                                        triangle8_6.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche, and this handler never
                                        ' resets it, so it keeps the value 1 after the call.
                                        gauche = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' This looks for a neighbour a further 30 px to the left, checked on its d side with
            ' couleur 2 or 4; its value pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' This is the same piece-above check as in attempt 1. It again stores into chiffre4b
            ' but sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check repeats here. Attempt 1 did not move the piece, so this tests
            ' where attempt 2 put it, or the raw drop position if it did not snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' In the form for attempt 2, row 1 pairs the g value of the piece to the right
            ' (chiffre2g) with chiffre1d. Row 2 pairs the d value of the piece to the left with
            ' chiffre1g, and row 3 pairs the piece above with chiffre1h.
            If trg2 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule applies again. For example, chiffre2g 9 with chiffre1d
                    ' 7 shows "9 - 7", while chiffre2g 4 shows "7 - 4".
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules match attempt 1, driven here by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only when neither side placement snapped. It places this piece
        ' directly below a placed piece, 53 px lower at the same Left, using that piece's b side
        ' with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px row step is subtracted before the ±10 test. For
                                ' example, ctrl at Top 100 and a piece at Top 160 gives 160 - 100
                                ' - 53 = 7, so the piece snaps to Top 153.
                                If triangle8_6.Top - ctrl.Top - 53 <= 10 And triangle8_6.Top - ctrl.Top - 53 >= -10 And triangle8_6.Left - ctrl.Left <= 10 And triangle8_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle8_6.Top = ctrl.Top + 53
                                        triangle8_6.Left = ctrl.Left
                                        triangle8_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' In this attempt, trd3 tracks a neighbour 30 px to the left, checked on its d side
            ' and paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If

            ' trh3 tracks a neighbour 30 px to the right, checked on its g side and paired with
            ' chiffre1d. It does not track a piece above, because the piece above is the one this
            ' piece was just placed under, and that piece already fills row 1.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_6.Left + 30 = ctrl3.Left And triangle8_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check repeats for the position chosen by attempt 3, or for the raw drop
            ' position if no attempt snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And ctrl4.Name <> "triangle8_6" Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' In the form for attempt 3, row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculseul4 = New calculseul
                calculseul4.Show()
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2b
                    calculseul4.chiffre2.Text = chiffre1h
                    calculseul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here uses the right-hand neighbour, so chiffre6 receives chiffre1d rather
                ' than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4g
                        calculseul4.chiffre6.Text = chiffre1d
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If

                ' The blanking matches the other two forms, keyed here on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' This is reached with no snap when no placed piece was within tolerance or the piece was
        ' not high enough above socle1. A colour mismatch or overlap never gets here, because
        ' those paths exit earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_6.Top = triangle8_1.Top
            triangle8_6.Left = triangle8_1.Left
        End If

        ' Each successful placement adds one to compteurtriangle and shows it in compteur;
        ' unsnapped drops leave the count unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
