' Handles the mouse release of triangle30_4, either swapping it for triangle30_5 on a right click
' or trying to snap it beside a disabled triangle on Panel1 so that the touching sides carry
' matching colour codes. Three placements are tried in order: to the right of a triangle, to the
' left of one, then below one. Each successful snap then checks the two other spots around the new
' position. Colour codes and side numbers come from couleur_triangle and chiffrage, which are
' given name strings in couleur1 and chiffre; their results are read back from couleur, chiffreg,
' chiffred and chiffreb. A colour mismatch or an overlap sends the piece back to triangle30_1's
' position, while a valid snap opens a calculseul form with one row per touching pair and
' increments the placement counter.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle30_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_4.MouseUpEvent
        ' A right click (button 2) shows triangle30_5 in place of this piece and returns before
        ' any placement work. BringToFront keeps the newly shown piece above the other controls in
        ' the panel.
        If e.button = 2 Then
            triangle30_4.Visible = False
            triangle30_5.Visible = True
            triangle30_5.BringToFront()
            Exit Sub
        End If

        ' A left release clears _mouseDown. Other buttons leave that flag as it is but still run
        ' the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are indexed by placement branch: 1 is right of a triangle, 2 is left of one
        ' and 3 is below one. For each branch they record whether the snap itself (trg), the
        ' second neighbour (trd) and the third neighbour (trh) matched. They are reset on every
        ' release so that an earlier drop cannot switch on rows or the counter update for this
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

        ' Fixed numbers on this piece's sides, as the pairing below uses them. chiffre1g is paired
        ' with a neighbour 30 pixels to the left, chiffre1d with one 30 pixels to the right, and
        ' chiffre1h with the triangle 53 pixels above.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 4

        'triangle vers la gauche
        For a = 1 To 61
            ' Builds the names triangle1_1 to triangle61_5 using only odd second indices (1, 3,
            ' 5), which gives 183 names, and compares each one with every control in Panel1.
            ' Triangles with even second indices are looked at only by the overlap check further
            ' down.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In (Panel1.Controls)
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count as anchors, because a snapped piece is
                        ' disabled below. The Top test limits snapping to drops above socle1.Top
                        ' minus one triangle height.
                        If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". couleur is read right after
                            ' couleur_triangle, which works from this name for the anchor's d
                            ' side.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' anchor, on the anchor's row. For example, an anchor at Left 125, Top
                            ' 100 and a piece dropped at Left 160, Top 105 give 160 - 155 = 5 and
                            ' 105 - 100 = 5. Both are inside the window, so the piece snaps to
                            ' Left 155, Top 100.
                            If triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left + 30) <= 10 And triangle30_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must carry code 3 or 4. Across this handler
                                ' code 4 passes every side test (b accepts 1 or 4, g accepts 2 or
                                ' 4, d accepts 3 or 4). Any other code rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffrage works from the name in chiffre, and its d-side
                                    ' result is copied into chiffre2d. That value becomes the
                                    ' operand paired with chiffre1g in row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the snap spot and disabled,
                                    ' which marks it as placed. This lets the neighbour and
                                    ' overlap checks below compare exact coordinates.
                                    triangle30_4.Top = ctrl.Top
                                    triangle30_4.Left = ctrl.Left + 30
                                    triangle30_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle30_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the piece now fixed, this looks for a placed triangle exactly 30 pixels to its
        ' right on the same Top. Unlike the first scan, it needs exact equality rather than the
        ' ±10 window.
        If trg1 = 1 Then
            '1er cercle bleu
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In (Panel1.Controls)
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g side is the one checked here, and its number
                                ' is later paired with this piece's chiffre1d.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                Me.couleur_triangle()
                                If triangle30_4.Left + 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                    ' On a match, the neighbour's g number becomes chiffre3g for
                                    ' row 2. On a mismatch, the snap already made is undone by
                                    ' sending the piece home.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        Me.chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored because the snap above disabled the
                                        ' piece; a rejected piece would otherwise stay marked as
                                        ' placed.
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The third neighbour is a placed triangle exactly 53 pixels above at the same Left,
        ' checked on its b side (code 1 or 4). Its number, chiffre4b, is later paired with
        ' chiffre1h.
        If trg1 = 1 Then
            '3ème cercle en v
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In (Panel1.Controls)
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                Me.couleur_triangle()
                                ' The match needs exact equality, so it relies on the snap above
                                ' having set Top and Left exactly.
                                If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        Me.chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '4ème bleu
        For h = 1 To 61
            ' The overlap check runs whether or not anything snapped. Any disabled triangle with
            ' an even second index (2, 4, 6) sitting exactly at this piece's position, other than
            ' the piece itself, makes the drop fail. The name test matters because triangle30_4 is
            ' itself in the even-index scan and, once disabled by a snap, would otherwise collide
            ' with itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In (Panel1.Controls)
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_4" Then
                                'l'erreur entraine de toute facon le depart d'une zone sans couleur
                                triangle30_4.Enabled = True
                                ' The piece returns to triangle30_1's position, and the handler
                                ' exits before any form opens or the counter changes.
                                triangle30_4.Top = triangle30_1.Top
                                triangle30_4.Left = triangle30_1.Left
                                triangle30_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is shown for this placement. Row 1 holds the snapped pair, and
        ' rows 2 and 3 are filled only when trd1 or trh1 matched.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". A
            ' value outside 1 to 4 leaves row 1's operands and sign untouched.
            If operation = 1 Then


                ' Addition always shows the anchor's number first and this piece's chiffre1g
                ' second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then


                ' Subtraction puts the larger number first so the shown difference is not
                ' negative. With chiffre2d = 3 and chiffre1g = 1 the row reads 3 - 1. On a tie the
                ' Else branch shows chiffre1g first.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else


                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. Rnd() lies in [0, 1), so 2 * Rnd() +
                ' 1 lies in [1, 3), and Int gives 1 or 2 with about equal odds; that picks which
                ' factor is shown first.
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
                ' Division uses the same larger-first order as subtraction, so the first number
                ' shown is never smaller than the second.
                If chiffre2d > chiffre1g Then


                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else


                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's number (chiffre3g) with this piece's
            ' chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then


                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre3g = 5 and chiffre1d = 9 the test 5 > 9 fails, so
                    ' row 2 shows 9 - 5.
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

            ' Row 3 pairs the upper neighbour's number (chiffre4b) with chiffre1h, again using the
            ' same ordering rules.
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

            ' A row with no matching neighbour is filled with "/" and its result box is disabled,
            ' so no answer can be typed there.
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

            ' When only row 1 is in use, the total box is also shown as "/" and disabled, leaving
            ' row 1's result as the only active entry.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, the m labels of each used row get nombrechiffre followed
            ' by " x". For example, nombrechiffre = 10 gives "10 x". Labels of unused rows are
            ' left as they are.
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
        Else
            'triangle vers la droite
            For a = 1 To 61
                ' The second attempt is reached only when the right-of-anchor snap did not happen.
                ' Here the piece snaps 30 pixels left of an anchor, matched on the anchor's g side
                ' (code 2 or 4), and the anchor's number goes to chiffre2g.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The same ±10 window is now centred on ctrl.Left - 30. For
                                ' example, an anchor at Left 125 and a piece at Left 100 give 100
                                ' - 95 = 5, so the piece snaps to Left 95.
                                If triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10 And triangle30_4.Left - (ctrl.Left - 30) <= 10 And triangle30_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_4.Top = ctrl.Top
                                        triangle30_4.Left = ctrl.Left - 30
                                        triangle30_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '2ème cercle bleu
            If trg2 = 1 Then
                ' The second neighbour for this branch must sit exactly 30 pixels to the left on
                ' the same Top. It is checked on its d side (code 3 or 4) and gives chiffre3d for
                ' row 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' Exact equality again depends on the snap having placed the
                                    ' piece precisely at ctrl.Left - 30.
                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '3ème cercle en v
            If trg2 = 1 Then
                ' The upper-neighbour check is the same as in the first branch and fills the same
                ' chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If triangle30_4.Top - 53 = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap test as in the first branch, now after a left-of-anchor
            ' attempt; it also runs when trg2 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_4" Then
                                    'l'erreur entraine de toute facon le depart d'une zone sans couleur
                                    triangle30_4.Enabled = True
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's chiffre2g with chiffre1d. Row 2 pairs the left neighbour's
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calcul1 As New calculseul
                calcul1.Show()

                If operation = 1 Then


                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' For subtraction, the larger of chiffre2g and chiffre1d is shown first, and a
                    ' tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else


                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If

                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()


                    ' The same 1-or-2 draw as above decides which factor comes first.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else

                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else

                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If

                    calcul1.signe1.Text = ":"
                End If

                '3 et 4 ou 4eme colonne
                If trd2 = 1 Then
                    If operation = 1 Then

                        ' The left neighbour's d number is paired with this piece's chiffre1g,
                        ' because that neighbour touches the side checked against left neighbours.
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else

                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If

                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else

                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If

                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else


                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If

                '5 et 6ème colonne
                If trh2 = 1 Then
                    If operation = 1 Then

                        ' Row 3 uses the upper neighbour exactly as in the first branch.
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else

                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If

                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else

                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If

                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else

                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If

                        calcul1.signe3.Text = ":"
                    End If
                End If


                ' Placeholder rows and disabled boxes follow the same rules as in the first
                ' branch, now keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                ' The multiplier prefix is applied only to rows that were filled in this branch.
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt is used only when neither side snap succeeded. It snaps the piece 53
        ' pixels below an anchor at the same Left, matched on the anchor's b side (code 1 or 4).
        If trg1 = 0 And trg2 = 0 Then
            'cercle du bas en bas
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()
                                ' Both Top - ctrl.Top - 53 and Left - ctrl.Left must lie within
                                ' ±10. For example, an anchor at Left 125, Top 100 and a piece
                                ' dropped at Left 128, Top 150 give -3 and 3, so the piece snaps
                                ' to Left 125, Top 153.
                                If triangle30_4.Top - ctrl.Top - 53 <= 10 And triangle30_4.Top - ctrl.Top - 53 >= -10 And triangle30_4.Left - ctrl.Left <= 10 And triangle30_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece takes Top = anchor Top + 53, the same row
                                        ' spacing the upper-neighbour checks use.
                                        triangle30_4.Top = ctrl.Top + 53
                                        triangle30_4.Left = ctrl.Left
                                        triangle30_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '2ème cercle bleu
            If trg3 = 1 Then
                ' The left neighbour on the new row must sit exactly 30 pixels to the left. It is
                ' checked on its d side (code 3 or 4) and gives chiffre3d for row 2.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle30_4.Left - 30 = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' The right neighbour must sit exactly 30 pixels to the right. It is checked on
                ' its g side (code 2 or 4) and gives chiffre4g for row 3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle30_4.Left + 30 = ctrl3.Left And triangle30_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated for the below-anchor attempt and rejects a spot already
            ' occupied by an even-indexed placed triangle.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle30_4" Then
                                    'l'erreur entraine de toute facon le depart d'une zone sans couleur
                                    triangle30_4.Enabled = True
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's chiffre2b with chiffre1h. Row 2 pairs the left neighbour's
            ' chiffre3d with chiffre1g, and row 3 pairs the right neighbour's chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then

                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division show the larger of chiffre2b and chiffre1h first,
                    ' and a tie puts chiffre1h first.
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
                '3 et 4ème colonne
                If trd3 = 1 Then
                    If operation = 1 Then

                        ' Addition shows the neighbour's number before this piece's side number,
                        ' as in the other branches.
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
                '5 et 6ème colonne
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the right neighbour's chiffre4g with this piece's chiffre1d.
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

                ' Rows without a matching neighbour get the "/" placeholders and disabled result
                ' boxes, keyed on trd3 and trh3.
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
        ' A drop with no anchor inside any snap window, or one at or below the socle line, ends
        ' here and the piece returns to triangle30_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_4.Top = triangle30_1.Top
            triangle30_4.Left = triangle30_1.Left
        End If
        ' Only successful placements reach this point, because rejected drops exit earlier. The
        ' count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
