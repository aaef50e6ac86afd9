' Handles a mouse release on the triangle27_6 piece of the jeua2 form. A right click swaps it for
' triangle27_1; any other release tries to snap it to an already placed, disabled piece in Panel1.
' Three attachments are tried in order: right of a piece, left of a piece, then below a piece.
' Each one compares one side of this piece with a side of the target using the colour code from
' couleur_triangle, then checks the two other neighbours at the snapped spot. A colour mismatch or
' an overlap sends the piece back to triangle27_1's position. A success opens a calculseul form
' with one arithmetic row per matched side and adds one to the placed-piece counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Any button code other than 2 goes on to the
    ''' placement attempt, so a middle-button release is handled like a left release, except that it
    ''' does not clear the drag flag.
    ''' </summary>
    Private Sub triangle27_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle27_6.MouseUpEvent
        ' Button 2 is the right button: it swaps this piece for triangle27_1, which is then
        ' brought to the front. The placement logic below does not run afterwards.
        If e.button = 2 Then
            triangle27_6.Visible = False
            triangle27_1.Visible = True
            triangle27_1.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the shared _mouseDown flag. Nothing below depends on which button
        ' was released.
        If e.button = 1 Then _mouseDown = False

        ' All nine link flags are set to 0 on each release. Later branches test trg1, trg2 and
        ' trg3 to choose which attachment to try and whether to count the drop, so a 1 left from
        ' an earlier drop would skip cases or add to the counter wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values of this piece's three sides. In every calculseul row, g is
        ' paired with a neighbour's d value, d with a neighbour's g value, and h with a
        ' neighbour's b value.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 4

        ' First attachment: look for placed pieces named triangle<a>_<b>, with a from 1 to 61 and
        ' b odd (1, 3, 5). Each name is found by walking the whole Panel1.Controls collection, so
        ' one pass makes 183 full scans of the panel.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The Top test allows
                        ' snapping only while this piece is at least one triangle1_1 height above
                        ' socle1. For example, with socle1.Top 600 and a height of 50, this
                        ' piece's Top must be below 550.
                        If ctrl.Enabled = False And triangle27_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix and
                            ' keeps the rest, so "triangle12_3" gives "coul12_3d". couleur1 is set
                            ' just before couleur_triangle is called and couleur is read just
                            ' after, so this order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window is ±10 pixels on each axis around the slot just
                            ' right of the target, at its Left plus 30 and the same Top. A target
                            ' at Left 200, Top 100 accepts this piece at Left 236, Top 95, because
                            ' 236 - 230 = 6 and 95 - 100 = -5.
                            If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left + 30) <= 10 And triangle27_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 allow a join with the target's d side.
                                ' The other side tests accept 1 or 3 instead, and code 4 passes
                                ' every side test in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is the name passed to chiffrage, and chiffred holds
                                    ' its result for a d side. The name must be set before the
                                    ' call, and chiffre2d must be copied right after, before a
                                    ' later chiffrage call replaces the value.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact slot and is disabled. Every
                                    ' scan here looks only at disabled controls, so from now on
                                    ' this piece counts as placed when other pieces are dropped.
                                    triangle27_6.Top = ctrl.Top
                                    triangle27_6.Left = ctrl.Left + 30
                                    triangle27_6.Enabled = False

                                    ' trg1 = 1 turns on the neighbour checks below and skips the
                                    ' left and lower attachments.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap window sends the piece
                                    ' back to triangle27_1's position and ends the handler. No
                                    ' form opens and the counter does not change.
                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' The neighbour checks run only after a snap. They compare coordinates exactly because
        ' this piece now has the target's aligned Top and Left, not the dropped position.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The right-hand neighbour sits exactly 30 pixels further right at
                                ' the same Top. Its g side must have colour code 1 or 4.
                                If triangle27_6.Left + 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg holds chiffrage's result for a g side. It is
                                        ' copied into chiffre3g at once, for row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting a neighbour after the snap must also re-enable
                                        ' the piece, because the snap disabled it. Otherwise it
                                        ' would stay marked as placed at triangle27_1's position.
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check for this attachment looks at the piece directly above, 53 pixels higher
        ' at the same Left. Its b side needs colour code 3 or 4, and a match fills chiffre4b for
        ' row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' The same reset as for the right-hand neighbour: the
                                        ' piece goes back to triangle27_1's position, is enabled
                                        ' again, and the handler ends before any form or counting.
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        triangle27_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs whether or not the attachment snapped. Any disabled piece with
        ' an even suffix (2, 4, 6) at exactly this Top and Left blocks the spot.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece from matching itself. It has suffix 6
                            ' and may have just been disabled by the snap.
                            If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then

                                ' The piece returns to triangle27_1's position, enabled again.
                                ' Leaving here skips the form and the counter, so a blocked drop
                                ' does not count as a placement.
                                triangle27_6.Enabled = True

                                triangle27_6.Top = triangle27_1.Top
                                triangle27_6.Left = triangle27_1.Left
                                triangle27_6.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The exercise form is built only after a successful snap right of a target. Each of its
        ' three rows pairs a neighbour's value with the matching side value of this piece.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()

            ' operation is shared state set outside this handler. A value other than 1 to 4 leaves
            ' row 1's operands and sign as the new form created them.
            If operation = 1 Then
                ' Addition uses a fixed order: the target's d value first, then this piece's g
                ' value (5).
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the difference is never negative.
                ' With chiffre2d = 3 and chiffre1g = 5 the row reads 5 - 3. Equal values take the
                ' Else branch, which gives the same difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 with
                ' equal odds because Rnd returns a value in [0, 1). For example, Rnd = 0.73 gives
                ' Int(2.46) = 2, which swaps the operands.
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
                ' Division uses the same larger-first order as subtraction. For example, 5 and 3
                ' are shown as 5 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row 2 is filled only if the right-hand neighbour matched. It pairs that neighbour's
            ' g value with this piece's d value (7).
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g = 9 and chiffre1d = 7 the row reads 9 - 7. With chiffre3g = 4
                    ' it reads 7 - 4.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order is drawn again for this row, so rows 1 and 2 can show their
                    ' operands in different orders on the same form.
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

            ' Row 3 pairs the upper neighbour's b value with this piece's h value (4). It uses the
            ' same four operation rules as the rows above.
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

            ' An unused row shows "/" in both operands and in its result box. The result box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' Rows 2 and 3 are blanked separately, so a form can have row 1 with either extra row,
            ' both, or neither.
            If trh1 = 0 Then

                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If


            ' When row 1 is the only filled row, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand label gets nombrechiffre followed by "
            ' x"; for example, 3 gives "3 x". m1 and m2 always get it, while m3 to m6 get it only
            ' when their row is used, so unused rows keep the labels the form created.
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

        ' Second attachment, tried only when no right-of-target snap happened: this piece to the
        ' left of a placed piece, joined to that piece's g side.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_6.Top < (socle1.Top - triangle1_1.Height) Then

                                ' The same name rule as in the first pass, but with the suffix
                                ' "g". Here the target's g side faces this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The window is centred on the target's Left minus 30. A target at
                                ' Left 200, Top 100 accepts this piece at Left 160 to 180 and Top
                                ' 90 to 110, then snaps it to Left 170, Top 100.
                                If triangle27_6.Top - ctrl.Top <= 10 And triangle27_6.Top - ctrl.Top >= -10 And triangle27_6.Left - (ctrl.Left - 30) <= 10 And triangle27_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only colour codes 1 and 4 allow a join with the target's g
                                    ' side. A match stores the target's value in chiffre2g for row
                                    ' 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_6.Top = ctrl.Top
                                        triangle27_6.Left = ctrl.Left - 30
                                        triangle27_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attachment and is never
                                        ' cleared in this handler, so it stays 1 after later drops
                                        ' that attach differently.
                                        gauche = 1
                                    Else
                                        ' A mismatch inside the window sends the piece back
                                        ' without re-enabling it. That is harmless when no earlier
                                        ' target in this pass has snapped it.
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' The neighbours mirror the first attachment. The piece 30 pixels to the left must
            ' have colour code 2 or 4 on its d side, and its value goes to chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' The exact comparison uses the snapped Left, so only a piece
                                    ' sitting exactly one 30-pixel step to the left counts.
                                    If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece above is tested just as in the first attachment and fills the same
            ' chiffre4b field for row 3.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle27_6.Top - 53 = ctrl3.Top And triangle27_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If
            ' This is the same even-suffix overlap check as after the first attachment. It also
            ' runs when this attachment found no target.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then

                                    triangle27_6.Enabled = True

                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    triangle27_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Here row 1 pairs the target's g value with this piece's d value (7), and row 2 pairs
            ' the left neighbour's d value with this piece's g value (5).
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2g = 9 and chiffre1d = 7 the row reads 9 - 7. With chiffre2g = 2
                    ' it reads 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same one-in-two draw as before chooses whether the target's value or
                    ' this piece's d value comes first.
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


                ' Row 2 uses the left neighbour's d value against this piece's g value (5). It is
                ' filled only if trd2 was set.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre3d = 8 and chiffre1g = 5 give 8 - 5 and 8 : 5.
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

                ' Row 3 is built the same way as row 3 of the first attachment, from chiffre4b and
                ' chiffre1h (4).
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

                ' Rows this attachment did not fill are blanked with "/" and their result boxes
                ' disabled, as in the first attachment.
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


                ' When neither neighbour matched, the total box is disabled too, leaving only row
                ' 1 to answer.
                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The " x" prefixes follow the same per-row rule, using trd2 and trh2.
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

        ' Third attachment, tried only when neither side attachment snapped: this piece directly
        ' below a placed piece, joined to that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The suffix "b" picks the target's lower side, which is the side
                                ' this piece meets when it sits 53 pixels below.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centred 53 pixels below the target at the same
                                ' Left. A target at Top 100, Left 200 accepts Top 143 to 163 and
                                ' Left 190 to 210, then snaps the piece to Top 153, Left 200.
                                If triangle27_6.Top - ctrl.Top - 53 <= 10 And triangle27_6.Top - ctrl.Top - 53 >= -10 And triangle27_6.Left - ctrl.Left <= 10 And triangle27_6.Left - ctrl.Left >= -10 Then

                                    ' Only colour codes 3 and 4 allow a join with the target's b
                                    ' side. A match stores its value in chiffre2b for row 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle27_6.Top = ctrl.Top + 53
                                        triangle27_6.Left = ctrl.Left
                                        triangle27_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_6.Top = triangle27_1.Top
                                        triangle27_6.Left = triangle27_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next


            Next


            ' The left neighbour, 30 pixels to the left at the same Top, must have colour code 2
            ' or 4 on its d side. Its value goes to chiffre3d for row 2.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle27_6.Left - 30 = ctrl2.Left And triangle27_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this attachment, row 3 comes from the right-hand neighbour, not a piece above. It
            ' sits 30 pixels to the right, its g side needs colour code 1 or 4, and its value goes
            ' to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' The exact comparison relies on the snapped position, so only
                                    ' a piece exactly one step to the right at the same Top
                                    ' counts.
                                    If triangle27_6.Left + 30 = ctrl3.Left And triangle27_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle27_6.Top = triangle27_1.Top
                                            triangle27_6.Left = triangle27_1.Left
                                            triangle27_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If


            ' This is the final even-suffix overlap check. It runs even when this attachment did
            ' not snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle27_6.Top = ctrl4.Top And triangle27_6.Left = ctrl4.Left And ctrl4.Name <> "triangle27_6" Then

                                    triangle27_6.Enabled = True

                                    triangle27_6.Top = triangle27_1.Top
                                    triangle27_6.Left = triangle27_1.Left
                                    triangle27_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Row 1 pairs the target's b value with this piece's h value (4). Row 2 pairs the left
            ' neighbour's d value with g (5), and row 3 pairs the right neighbour's g value with d
            ' (7).
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2b = 2 and chiffre1h = 4 the row reads 4 - 2. With chiffre2b = 6
                    ' it reads 6 - 4.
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


                ' Row 2 is filled from chiffre3d and chiffre1g, using the same operation rules as
                ' the other attachments.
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

                ' Row 3 uses the right-hand neighbour's g value against this piece's d value (7).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre4g = 3 and chiffre1d = 7 give 7 - 3.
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

                ' Rows this attachment did not fill are blanked with "/" and their result boxes
                ' disabled.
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


                ' With only row 1 in use, the total box is blanked and disabled.
                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The " x" prefixes follow the same per-row rule, using trd3 and trh3.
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

        ' With no attachment found, the piece goes back to triangle27_1's position. This covers
        ' drops outside every snap window and drops too close to socle1. The piece stays enabled
        ' because only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_6.Top = triangle27_1.Top
            triangle27_6.Left = triangle27_1.Left

        End If

        ' The counter goes up by one for each successful placement and is shown in compteur. Every
        ' rejection above exits before this point, so only accepted drops are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
