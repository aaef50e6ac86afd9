' Handles the mouse release on the draggable triangle53_2 card. A right release swaps it for
' triangle53_3; any other release tests the card against the disabled cards already placed in
' Panel1 and either snaps it next to one of them or sends it back to where triangle53_1 sits.
' Placement is tried in three passes, each run only if the earlier ones failed: the card goes to
' the right of a placed card, to its left, or below it, and each pass then looks for more
' neighbours at exact offsets. The routines pass data through shared fields: couleur1 or chiffre
' is set, then couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg or
' chiffreb is read afterwards. A successful pass opens a calculseul form with one operation per
' contact, and the compteur label counts accepted drops.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle53_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_2.MouseUpEvent
        ' Button 2 hides this card and shows triangle53_3 in front. The handler leaves here, so the
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            Me.triangle53_2.Visible = False
            Me.triangle53_3.Visible = True
            Me.triangle53_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any button other than 2 goes on
        ' into the placement tests.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Nine flags, three per pass. trg marks that the pass anchored the card, and trd and trh
        ' mark that its first and second extra neighbour were found. They are cleared here, before
        ' any test, so nothing from an earlier drop carries into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'la première fois
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 1
        ' Pass one. Candidate anchors are the odd-suffix names triangle1_1 to triangle61_5, suffix
        ' 1, 3 or 5, which makes 183 names. Panel1.Controls is scanned in full for each name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give triangle12_3. A name with no matching control
                ' simply matches nothing in the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed cards. The drop must also be
                        ' above a line one card height over socle1: with socle1.Top = 500 and
                        ' triangle1_1.Height = 60, any Top of 440 or more is ignored.
                        If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 keeps everything after the eight letters of
                            ' "triangle". For example, triangle12_3 gives 12_3, so couleur1
                            ' becomes coul12_3d. The length 12 is longer than what remains, so the
                            ' whole tail is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it. That is how the anchor's colour code reaches the tests
                            ' below.
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 to the right of the
                            ' anchor, at the same Top. With an anchor at Left 100, Top 200, a
                            ' release at Left 135, Top 195 gives differences 5 and -5 and passes.
                            ' The card is then moved to exactly Left 130, Top 200.
                            If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left + 30) <= 10 And triangle53_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right-side value (suffix d) faces this card's left
                                ' edge. Only colour codes 1 and 4 are accepted on that side.
                                If couleur = 1 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                    ' chiffre is built from the same key as couleur1, so chiffrage
                                    ' reads the same card side. Its number comes back in chiffred,
                                    ' which is read straight after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap coordinates matter: the neighbour tests
                                    ' further on compare with = and no tolerance. They only match
                                    ' cards sitting exactly 30 across or 53 above this position.
                                    triangle53_2.Top = ctrl.Top
                                    triangle53_2.Left = ctrl.Left + 30
                                    ' A disabled card is the marker the loops use to recognise a
                                    ' placed card, so this marks triangle53_2 as placed. The later
                                    ' neighbour and overlap rejections set Enabled back to True.
                                    triangle53_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A nearby anchor whose colour does not match sends the card
                                    ' back onto triangle53_1 and ends the handler. No calculation
                                    ' form opens and the counter does not change.
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Next, the right-hand neighbour: a placed odd-suffix card exactly 30 to the right at the
        ' same Top. Its left-side value (suffix g) faces this card and must have colour code 3 or
        ' 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because the snap above set Left and
                                ' Top to precise values.
                                If triangle53_2.Left + 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the neighbour's number for the form's
                                        ' second row. trd1 records that this row is used.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole placement, even
                                        ' though an anchor was already accepted. The card goes
                                        ' back to triangle53_1 and is re-enabled before the
                                        ' handler leaves.
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, the card above: a placed odd-suffix card exactly 53 higher at the same Left. Its
        ' bottom value (suffix b) faces this card's top.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                    ' Any colour code from 1 to 4 passes here, so only a value
                                    ' outside that range causes the rejection below.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b and trh1 feed the third row of the form.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the even-suffix names, suffix 2, 4 or 6. If a placed one already sits
        ' exactly where this card now is, the drop is refused.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle53_2 is left out by name. Once snapped, it is disabled at
                            ' this very spot and would otherwise always match itself.
                            If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                triangle53_2.Enabled = True
                                triangle53_2.Top = triangle53_1.Top
                                triangle53_2.Left = triangle53_1.Left
                                triangle53_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form opens for each successful drop. It is shown first and filled
        ' afterwards. Rows with no neighbour are set to slashes further down.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation picks the sign: 1 is addition in a fixed order, 2 and 4 are subtraction
            ' and division with the larger value first, and 3 is multiplication in a random order.
            ' Any other value leaves signe1 and the operand boxes as the form set them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the left operand at least as big. With
                ' chiffre2d = 2 and chiffre1g = 4 the row reads 4 - 2. On a tie the Else branch
                ' puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd is always below 1, Int(2 *
                ' Rnd() + 1) is 1 or 2, so each operand order has an even chance.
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
                ' Division also takes the larger value first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found. It pairs the
            ' neighbour's chiffre3g with this card's chiffre1d, using the same ordering rules for
            ' each sign.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the upper card's chiffre4b with chiffre1h, again only if that
            ' card was found.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A missing neighbour is shown as slashes and its result box is disabled so it cannot
            ' be filled in.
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
            ' The total box is disabled only when both extra rows are missing, which leaves a
            ' single operation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of every filled row get the prefix
            ' nombrechiffre followed by " x". For example, nombrechiffre = 3 gives "3 x".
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
        'la première fois fin
        If trg1 = 0 Then
            ' Pass two runs only when pass one found no anchor. It tries to put the card 30 to the
            ' left of a placed card.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is now on this card's right, so its left-side value
                                ' (suffix g) is the one facing it. Colour codes 3 or 4 are
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 window applies, but centred on ctrl.Left - 30. With
                                ' an anchor at Left 100, a release at Left 65 passes (difference
                                ' -5) and snaps to Left 70.
                                If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left - 30) <= 10 And triangle53_2.Left - (ctrl.Left - 30) >= -10 Then 'pour permettre de chiffrer la carte décollée.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_2.Top = ctrl.Top
                                        triangle53_2.Left = ctrl.Left - 30
                                        triangle53_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour: a placed odd-suffix card exactly 30 to the left. Its right-side
            ' value (suffix d) faces this card, must have colour code 1 or 4, and is kept in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Card above: the same rule as in pass one, exactly 53 higher at the same Left with
            ' any colour code from 1 to 4. It reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap refusal as in pass one, applied to the snapped position of pass
            ' two.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pass-two form pairs the right-hand anchor's chiffre2g with chiffre1d in the
            ' first row. The second row pairs the left neighbour's chiffre3d with chiffre1g, and
            ' the third pairs the upper card's chiffre4b with chiffre1h.
            If trg2 = 1 Then   'calcul 2g
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 7 and chiffre1d = 1 give 7 - 1 here and 7 : 1 in
                    ' the division branch.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The slash and disabling rules are the same as on the first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'la troisième fois
        If trg1 = 0 And trg2 = 0 Then
            ' Pass three is tried only when neither side anchor was found. The card is hung 53
            ' below a placed card, at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is above, so its bottom value (suffix b) faces this
                                ' card's top. All colour codes from 1 to 4 pass.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 around the spot 53 below the anchor. With an
                                ' anchor at Top 200, Left 100, a release at Top 260, Left 95
                                ' passes (differences 7 and -5). The card then snaps to Top 253,
                                ' Left 100.
                                If triangle53_2.Top - ctrl.Top - 53 <= 10 And triangle53_2.Top - ctrl.Top - 53 >= -10 And triangle53_2.Left - ctrl.Left <= 10 And triangle53_2.Left - ctrl.Left >= -10 Then 'pour permettre de chiffrer la carte décollée.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle53_2.Top = ctrl.Top + 53
                                        triangle53_2.Left = ctrl.Left
                                        triangle53_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour exactly 30 to the left at the same Top. Its suffix d value needs
            ' colour code 1 or 4 and is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour exactly 30 to the right. Its suffix g value needs colour code 3
            ' or 4 and is kept in chiffre4g. In this pass trh3 marks a side neighbour, not a card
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
                                    If triangle53_2.Left + 30 = ctrl3.Left And triangle53_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'pour permettre de chiffrer la carte décollée.
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap refusal again, now for the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pass-three form pairs the upper card's chiffre2b with chiffre1h in the first
            ' row. The left neighbour's chiffre3d goes against chiffre1g, and the right
            ' neighbour's chiffre4g against chiffre1d.
            If trg3 = 1 Then 'calcul 3
                Dim calcul3 As New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The slash and disabling rules are the same as on the other two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No pass anchored the card, for example after a release outside every window or below the
        ' socle1 limit, so the card returns to triangle53_1's position. Rejections from earlier
        ' checks have already left the handler and never get here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_2.Top = triangle53_1.Top
            triangle53_2.Left = triangle53_1.Left
        End If
        ' At most one trg flag can be 1 here, because each pass runs only after the earlier ones
        ' failed. The counter rises once per accepted drop, and the compteur label shows the new
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
