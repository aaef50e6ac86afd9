' Handles the release of triangle49_4 in Panel1. A right-button release swaps it for triangle49_5.
' Otherwise the piece makes up to three snap tries in order: beside a placed triangle on its left,
' beside one on its right, then under one. After a snap it checks its other two neighbours. Each
' contact must pass a colour test through couleur_triangle and gives a number through chiffrage. A
' failed colour test, or a disabled even-numbered triangle at the same spot, sends the piece back
' to triangle49_1's position; success opens a calculseul form with one to three operations and
' raises the counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every variable this handler uses is declared outside it, except the form it creates. Values
    ''' left by an earlier call are still there when it starts, so the code below resets the ones it
    ''' depends on.
    ''' </summary>
    Private Sub triangle49_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_4.MouseUpEvent
        ' Button 2 is the right button. The piece is swapped for triangle49_5, and the rest of this
        ' handler does not run for triangle49_4 after the swap.
        If e.button = 2 Then
            triangle49_4.Visible = False
            triangle49_5.Visible = True
            ' BringToFront raises triangle49_5 to the top of the z-order among its sibling
            ' controls, so it is not drawn under a triangle it overlaps.
            triangle49_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A release of any button other than 1 or 2
        ' skips this but still goes through all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags record which snap happened (1, 2 or 3) and which extra neighbours were
        ' found. They outlive each call, so they are zeroed before any search; otherwise a
        ' previous drop could fill rows of the new form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own three numbers, fixed at 1, 2 and 8. Each row of the form pairs
        ' one of them with the number of whichever neighbour touches that side.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1h = 8

        ' Builds every odd-suffixed name from triangle1_1 to triangle61_5 (61 x 3 = 183 names) and
        ' compares each with every control in Panel1. A name with no control behind it is never
        ' matched, and triangle49_4 itself, with its even suffix, is not in this list.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as already placed. The drop must also be
                        ' above socle1's top minus one triangle height. A drop at or below that
                        ' line matches nothing here, and if the other tries also find nothing, the
                        ' piece is sent back at the end.
                        If Not ctrl.enabled And triangle49_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix: triangle12_3 gives 12_3, so couleur1 becomes coul12_3d.
                            ' A length of twelve covers the longest suffix, 61_5.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is read just after
                            ' it, so the assignment, the call and the test must stay in this
                            ' order.
                            couleur_triangle()
                            ' The snap window is 10 pixels each way around the spot 30 pixels
                            ' right of the triangle. Example: a triangle at Left 100, Top 200 and
                            ' a drop at Left 125, Top 205 give 125 - 130 = -5 and 205 - 200 = 5,
                            ' both inside, so the piece lands at Left 130, Top 200.
                            If triangle49_4.Top - ctrl.Top <= 10 And triangle49_4.Top - ctrl.Top >= -10 And triangle49_4.Left - (ctrl.Left + 30) <= 10 And triangle49_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 3 and 4 on this side accept the piece; any
                                ' other value rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage and chiffred is read after
                                    ' it, the same pattern as the colour lookup above.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour and overlap
                                    ' checks below use plain equality instead of a window. The
                                    ' scan keeps going after a match, and later names are tested
                                    ' against this new position.
                                    triangle49_4.Top = ctrl.Top
                                    triangle49_4.Left = ctrl.Left + 30
                                    ' Every search in this handler treats a disabled control as
                                    ' placed, so from here on triangle49_4 counts as on the board.
                                    ' For that reason each later rejection sets Enabled back to
                                    ' True.
                                    triangle49_4.Enabled = False
                                    ' trg1 now opens the two neighbour searches and the form, and
                                    ' it keeps the second and third tries from running.
                                    trg1 = 1
                                Else
                                    ' Wrong colour sends the piece back to triangle49_1's
                                    ' position. Enabled has not been changed yet on this path, so
                                    ' it is left alone. Leaving here means no form is opened and
                                    ' the counter stays the same.
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-hand neighbour is looked up only after a snap. Its g-suffixed colour is read
        ' because that is the side touching the piece.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match 30 pixels to the right at the same Top.
                                ' With the piece at Left 130, it finds a placed triangle at Left
                                ' 160.
                                If triangle49_4.Left + 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 is accepted on this side. The number
                                    ' read becomes chiffre3g, and trd1 marks row 2 of the form as
                                    ' used.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here undoes the snap. The piece was disabled
                                        ' when it snapped, so it is both moved back and enabled
                                        ' again before leaving.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This finds the neighbour above: exactly 53 pixels higher at the same Left. Every
        ' vertical snap and check in this handler uses that same 53-pixel step.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                    ' Only colour values 1 and 4 are accepted on this side. The
                                    ' number becomes chiffre4b, and trh1 marks row 3 as used.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffixed names (_2, _4, _6). It runs whether or not the
        ' piece snapped. A drop that sits exactly on a disabled even-numbered triangle is sent
        ' back even with trg1 still 0, and then the other tries never run.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle49_4 is itself one of these names and is disabled after a
                            ' snap. Without the name test it would always find itself and never
                            ' stay placed.
                            If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle49_4" Then
                                    ' This is the same undo as for a rejected colour: re-enable,
                                    ' move back to triangle49_1, and leave before the form and the
                                    ' counter.
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only here, after every colour and overlap check for this snap has
        ' passed. A rejected drop therefore never leaves a half-filled calculseul open.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' Row 1 pairs the left triangle's number, chiffre2d, with the piece's chiffre1g. For +
            ' the two are written in that order.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                ' For - the larger value is written first. Example: chiffre2d 5 and chiffre1g 1
                ' give 5 - 1. On a tie chiffre1g goes first, which shows the same two numbers.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's
                        ' range (0 up to, but not including, 1) to 1 or 2, so both factor orders
                        ' are equally likely. Example: Rnd 0.7 gives Int(2.4) = 2, which puts
                        ' chiffre1g first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        ' For : the larger value is the first operand, as for -. An operation
                        ' value outside 1 to 4 writes nothing into row 1.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only if a right-hand neighbour was found. It pairs chiffre3g with
            ' the piece's chiffre1d, using the same four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 is filled only if a neighbour above was found. It pairs chiffre4b with
            ' chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' A row with no neighbour shows / in both operands and in its resultat field, and that
            ' field is disabled.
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
            ' total is disabled only when rows 2 and 3 are both unused, that is, when the drop
            ' produced a single operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row's two operand labels get nombrechiffre
            ' followed by x. m1 and m2 are always filled here because row 1 always exists in this
            ' form.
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

        ' The second try runs only if the first did not snap. Here the piece goes to the left of a
        ' placed triangle, so that triangle's g-suffixed colour is read.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.enabled And triangle49_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is 10 pixels each way around the spot 30 pixels left
                                ' of the triangle. Example: a triangle at Left 100, Top 200 and a
                                ' drop at Left 65, Top 198 give 65 - 70 = -5 and -2, so the piece
                                ' lands at Left 70, Top 200.
                                If triangle49_4.Top - ctrl.Top <= 10 And triangle49_4.Top - ctrl.Top >= -10 And triangle49_4.Left - (ctrl.Left - 30) <= 10 And triangle49_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any colour from 1 to 4 accepts; the number read becomes
                                    ' chiffre2g.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_4.Top = ctrl.Top
                                        triangle49_4.Left = ctrl.Left - 30
                                        triangle49_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the matched triangle on the right, the other side's neighbour is looked up
            ' exactly 30 pixels to the left.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                        ' Its d-suffixed colour must be 3 or 4; the number becomes
                                        ' chiffre3d, and trd2 marks row 2 as used.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This undoes the snap as in the first try: move back,
                                            ' re-enable, leave.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour above is found and tested exactly as in the first try, filling
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as after the first try. It runs whenever the first
            ' try did not snap, even if this try also found nothing.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second try. Row 1 pairs the right-hand triangle's chiffre2g with the
            ' piece's chiffre1d, the opposite sides from the first try.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculseul1.chiffre1.Text = chiffre2g
                            calculseul1.chiffre2.Text = chiffre1d
                        Else
                            calculseul1.chiffre1.Text = chiffre1d
                            calculseul1.chiffre2.Text = chiffre2g
                        End If
                        calculseul1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2g
                                calculseul1.chiffre2.Text = chiffre1d
                            Else
                                calculseul1.chiffre1.Text = chiffre1d
                                calculseul1.chiffre2.Text = chiffre2g
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul1.chiffre1.Text = chiffre2g
                                    calculseul1.chiffre2.Text = chiffre1d
                                Else
                                    calculseul1.chiffre1.Text = chiffre1d
                                    calculseul1.chiffre2.Text = chiffre2g
                                End If
                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with the piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is filled the same way as in the first try, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Unused rows get the same / placeholders and disabled fields as in the first try,
                ' keyed here on trd2 and trh2.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first try, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The third try runs only if neither side snap happened. The piece goes under a placed
        ' triangle, whose b-suffixed colour is read.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.enabled And triangle49_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the triangle at the same
                                ' Left. Example: a triangle at Top 200, Left 100 and a drop at Top
                                ' 258, Left 96 give 258 - 200 - 53 = 5 and 96 - 100 = -4, so the
                                ' piece lands at Top 253, Left 100.
                                If triangle49_4.Top - ctrl.Top - 53 <= 10 And triangle49_4.Top - ctrl.Top - 53 >= -10 And triangle49_4.Left - ctrl.Left <= 10 And triangle49_4.Left - ctrl.Left >= -10 Then
                                    ' Only colours 1 and 4 accept, the same values the
                                    ' above-neighbour checks in the other tries require; the
                                    ' number becomes chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping exactly 53 below lets the two side checks that
                                        ' follow use plain equality on Top.
                                        triangle49_4.Top = ctrl.Top + 53
                                        triangle49_4.Left = ctrl.Left
                                        triangle49_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour, exactly 30 pixels to the left at the same Top.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                        ' Its d-suffixed colour must be 3 or 4; the number becomes
                                        ' chiffre3d.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour, exactly 30 pixels to the right. In this try trh3 marks that side
            ' neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle49_4.Left + 30 = ctrl3.Left And triangle49_4.Top = ctrl3.Top Then
                                        ' Any g-suffixed colour from 1 to 4 accepts; the number
                                        ' becomes chiffre4g.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check once more, reached only when both earlier tries failed to snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper triangle's chiffre2b with the piece's chiffre1h.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul1.chiffre1.Text = chiffre2b
                            calculseul1.chiffre2.Text = chiffre1h
                        Else
                            calculseul1.chiffre1.Text = chiffre1h
                            calculseul1.chiffre2.Text = chiffre2b
                        End If
                        calculseul1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2b
                                calculseul1.chiffre2.Text = chiffre1h
                            Else
                                calculseul1.chiffre1.Text = chiffre1h
                                calculseul1.chiffre2.Text = chiffre2b
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul1.chiffre1.Text = chiffre2b
                                    calculseul1.chiffre2.Text = chiffre1h
                                Else
                                    calculseul1.chiffre1.Text = chiffre1h
                                    calculseul1.chiffre2.Text = chiffre2b
                                End If
                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, the same pairing as
                ' row 2 of the second try.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with the piece's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul1.chiffre5.Text = chiffre4g
                                calculseul1.chiffre6.Text = chiffre1d
                            Else
                                calculseul1.chiffre5.Text = chiffre1d
                                calculseul1.chiffre6.Text = chiffre4g
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4g
                                    calculseul1.chiffre6.Text = chiffre1d
                                Else
                                    calculseul1.chiffre5.Text = chiffre1d
                                    calculseul1.chiffre6.Text = chiffre4g
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul1.chiffre5.Text = chiffre4g
                                        calculseul1.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul1.chiffre5.Text = chiffre1d
                                        calculseul1.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Placeholders for unused rows, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' Multiplier labels, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No try snapped, either because the drop was at or below the socle1 line or because it
        ' was too far from any placed triangle. The piece returns to triangle49_1's position.
        ' Enabled is left as it is, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_4.Top = triangle49_1.Top
            triangle49_4.Left = triangle49_1.Left
        End If
        ' Reaching here with a flag set means a snap passed every colour and overlap check. Each
        ' try runs only if the earlier ones did not snap, so the counter rises by exactly one per
        ' accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
