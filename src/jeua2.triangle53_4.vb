' Handles the release of the mouse over the draggable piece triangle53_4 on the jeua2 form. A
' right click swaps the piece for triangle53_5. Any other release tries to snap it onto a triangle
' already placed in Panel1, and a placed triangle is one whose Enabled is False. Three placements
' are tried in a fixed order: to the right of, to the left of, then below a placed triangle. Each
' edge is judged by setting couleur1 or chiffre to a 'coul' name, calling couleur_triangle or
' chiffrage, and reading couleur or chiffreg/chiffred/chiffreb. The first placement that snaps
' fills a new calculseul window, and any rejected or unplaced drop sends the piece back to
' triangle53_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path through this handler ends in one of two states: the piece is snapped and
    ''' disabled, or it is moved back to triangle53_1's Top and Left. The tr flags and chiffre
    ''' values are not declared here, so they keep their values between releases and are reset at
    ''' the start.
    ''' </summary>
    Private Sub triangle53_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_4.MouseUpEvent
        ' Button 2 (right) hides this piece and shows triangle53_5 in its place, brought to the
        ' front so it is drawn over overlapping controls. Nothing is snapped, calculated or
        ' counted on this path.
        If (e.button = 2) Then
            triangle53_4.Visible = False
            triangle53_5.Visible = True
            triangle53_5.BringToFront()
            Exit Sub
        End If

        ' Button 1 (left) ends the drag by clearing _mouseDown. Any other button value still runs
        ' the placement logic below.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which of the three placement cases snapped. The matching trd
        ' and trh flags record whether a second and a third neighbour were found for that case,
        ' and they decide which rows of calculseul are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values of this piece's edges. The calculs sections pair chiffre1g with a triangle
        ' on its left, chiffre1d with one on its right and chiffre1h with one above it.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 4

        'si le triangle est placé devant un triangle

        For a = 1 To 61
            ' Case 1, piece to the right of a placed triangle. Only names with an odd second index
            ' (1, 3, 5) are tried for rows 1 to 61, which gives 183 candidate names.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each candidate name is compared with every control of Panel1, so a name that has
                ' no control simply never matches.
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' A disabled triangle counts as already placed. The drop is only
                        ' considered while the piece's Top is above socle1.Top minus one
                        ' triangle1_1 height. For example, with socle1.Top 500 and a height of 50,
                        ' a Top of 449 is accepted and 450 is not.
                        If (ctrl.Enabled = False) And triangle53_4.Top < socle1.Top - triangle1_1.Height Then

                            'si le nouveau triangle est proche de la position du ctrl
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' Mid from position 9 skips the eight letters of 'triangle', so
                            ' 'triangle12_3' gives 'coul12_3d'; the length 12 just takes the rest
                            ' of the name. couleur is read after this call and decides whether the
                            ' placed triangle's edge accepts the piece.
                            Call couleur_triangle()
                            ' Tolerance test: the piece must lie within 10 px of the slot 30 px
                            ' right of ctrl, at the same Top. With ctrl at Left 100 and Top 200, a
                            ' drop at Left 135 and Top 195 gives differences of 5 and -5 and is
                            ' accepted; a drop at Left 141 gives 11 and is refused.
                            If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left + 30) <= 10 And triangle53_4.Left - (ctrl.Left + 30) >= -10 Then

                                'si le triangle placé à le bon bord
                                If couleur = 3 Or couleur = 4 Then
                                    ' Only couleur 3 or 4 accepts this edge. chiffre is set to the
                                    ' same 'coul…d' name before chiffrage, and chiffred is read
                                    ' afterwards as the value kept in chiffre2d for row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    'le triangle s'enclenche devant le bon bord
                                    triangle53_4.Top = ctrl.Top
                                    ' Snaps exactly onto the slot, so the neighbour checks that
                                    ' follow can use exact equality instead of a tolerance.
                                    triangle53_4.Left = ctrl.Left + 30
                                    ' Disabling is the same "placed" marker this handler looks for
                                    ' on other triangles, so from here on the piece counts as
                                    ' placed for later drops.
                                    triangle53_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong edge: the piece goes back to triangle53_1's position
                                    ' and the handler ends. Neither a calculseul window nor the
                                    ' counter is touched.
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next

            Next

        Next


        'si le triangle est placé à droite d'un triangle

        If trg1 = 1 Then
            ' Case 1, second edge. This runs only after a snap and looks for a placed odd triangle
            ' exactly 30 px to the right of the snapped piece, at the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                ' The neighbour's 'g' edge is queried, for example 'coul7_1g' for
                                ' triangle7_1.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                ' The position test that follows needs exact equality, which holds
                                ' because the piece was just snapped. Every couleur from 1 to 4
                                ' accepts this edge, so only other values reject the drop.
                                Call couleur_triangle()

                                'si le nouveau triangle est proche de la position du ctrl
                                If (triangle53_4.Left + 30) = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                    'si le triangle placé à le bon bord
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        ' chiffre3g keeps the right neighbour's value for row 2,
                                        ' paired with chiffre1d, and trd1 switches that row on.
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        'le triangle s'enclenche devant le bon bord
                                        trd1 = 1
                                    Else

                                        ' Rejected second edge: the snap is undone. The piece is
                                        ' moved back and re-enabled, because it was disabled when
                                        ' it snapped and would otherwise still count as a placed
                                        ' triangle.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        triangle53_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        'si le triangle est placé sous un triangle
        If trg1 = 1 Then
            ' Case 1, third edge. This looks for a placed odd triangle exactly 53 px higher at the
            ' same Left; 53 px is also the vertical step used when snapping below a triangle in
            ' case 3.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                ' The upper triangle's 'b' edge is queried, and only couleur 1 or
                                ' 4 accepts it.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()

                                'si le nouveau triangle est proche de la position du ctrl
                                If (triangle53_4.Top - 53) = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then
                                    'si le triangle placé à le bon bord
                                    If couleur = 1 Or couleur = 4 Then
                                        ' chiffre4b keeps the upper triangle's value for row 3,
                                        ' paired with chiffre1h, and trh1 switches that row on.
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        'le triangle s'enclenche devant le bon bord
                                        trh1 = 1
                                    Else

                                        ' Same rollback as for the second edge: the position is
                                        ' reset and Enabled restored before leaving.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        triangle53_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        'si le triangle n'est jamais placé

        For h = 1 To 61
            ' Overlap check: even-indexed triangles (2, 4, 6) are scanned for one that is already
            ' placed at exactly this piece's Top and Left. It runs even when nothing snapped, and
            ' then tests the drop position as it is.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    ' triangle53_4 itself fits the pattern (row 53, index 4) and is disabled after
                    ' a snap. Its own name is therefore excluded, or every snap would be undone
                    ' here.
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            'si le nouveau triangle est proche de la position du ctrl
                            If (triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_4")) Then
                                ' The spot is already taken, so this piece is re-enabled, sent
                                ' back to triangle53_1 and the handler ends before any calculation
                                ' or count.
                                triangle53_4.Enabled = True
                                triangle53_4.Top = triangle53_1.Top
                                triangle53_4.Left = triangle53_1.Left
                                triangle53_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next

            Next
        Next

        'calculs

        If trg1 = 1 Then
            ' Case 1 calculations: a new calculseul window is created and shown, and its labels
            ' are filled afterwards. Each release that snaps opens its own window.
            Dim _calculseul As New calculseul
            _calculseul.Show()

            ' Row 1 pairs the placed triangle's value (chiffre2d) with this piece's chiffre1g. For
            ' operation 1 the placed value is written first, with '+'.
            If operation = 1 Then
                _calculseul.chiffre1.Text = chiffre2d
                _calculseul.chiffre2.Text = chiffre1g
                _calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction writes the larger value first. With chiffre2d = 3 and chiffre1g = 1
                ' the row reads 3 - 1. With equal values the Else branch runs, and the numbers
                ' shown are the same either way.
                If chiffre2d > chiffre1g Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g

                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d

                End If
                _calculseul.signe1.Text = "-"


            ElseIf operation = 3 Then
                ' Multiplication picks the operand order at random. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and 1 keeps the placed value
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g

                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d

                End If

                _calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division follows the larger-first rule of subtraction; for example, values 2 and
                ' 4 are written as 4 : 2.
                If chiffre2d > chiffre1g Then
                    _calculseul.chiffre1.Text = chiffre2d
                    _calculseul.chiffre2.Text = chiffre1g

                Else
                    _calculseul.chiffre1.Text = chiffre1g
                    _calculseul.chiffre2.Text = chiffre2d

                End If

                _calculseul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    _calculseul.chiffre3.Text = chiffre3g
                    _calculseul.chiffre4.Text = chiffre1d
                    _calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger of the two first, as in row 1.
                    If chiffre3g > chiffre1d Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d

                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g

                    End If
                    _calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Random order again; a new Rnd draw is made, so rows 1 and 2 can end up in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d

                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g

                    End If

                    _calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        _calculseul.chiffre3.Text = chiffre3g
                        _calculseul.chiffre4.Text = chiffre1d

                    Else
                        _calculseul.chiffre3.Text = chiffre1d
                        _calculseul.chiffre4.Text = chiffre3g

                    End If

                    _calculseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when trh1 was set. It pairs the upper triangle's chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    _calculseul.chiffre5.Text = chiffre4b
                    _calculseul.chiffre6.Text = chiffre1h
                    _calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger-first rule, e.g. chiffre4b = 2 and chiffre1h = 4 give 4 - 2.
                    If chiffre4b > chiffre1h Then
                        _calculseul.chiffre5.Text = chiffre4b
                        _calculseul.chiffre6.Text = chiffre1h

                    Else
                        _calculseul.chiffre5.Text = chiffre1h
                        _calculseul.chiffre6.Text = chiffre4b

                    End If
                    _calculseul.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre5.Text = chiffre4b
                        _calculseul.chiffre6.Text = chiffre1h

                    Else
                        _calculseul.chiffre5.Text = chiffre1h
                        _calculseul.chiffre6.Text = chiffre4b

                    End If

                    _calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        _calculseul.chiffre5.Text = chiffre4b
                        _calculseul.chiffre6.Text = chiffre1h

                    Else
                        _calculseul.chiffre5.Text = chiffre1h
                        _calculseul.chiffre6.Text = chiffre4b

                    End If

                    _calculseul.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour shows '/' in both operands and its result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                _calculseul.chiffre3.Text = "/"
                _calculseul.chiffre4.Text = "/"
                _calculseul.resultat2.Text = "/"
                _calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                _calculseul.chiffre5.Text = "/"
                _calculseul.chiffre6.Text = "/"
                _calculseul.resultat3.Text = "/"
                _calculseul.resultat3.Enabled = False
            End If

            ' When neither extra neighbour exists, only row 1 remains and the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                _calculseul.total.Text = "/"
                _calculseul.total.Enabled = False
            End If

            'calcul série de nombres identiques
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, operand labels get nombrechiffre followed by ' x'.
                ' Row 1's labels always get it; those of rows 2 and 3 only when their flags are
                ' set.
                _calculseul.m1.Text = nombrechiffre & " x"
                _calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    _calculseul.m3.Text = nombrechiffre & " x"
                    _calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    _calculseul.m5.Text = nombrechiffre & " x"
                    _calculseul.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' Case 2, piece to the left of a placed triangle. It is tried only when case 1 did not
        ' snap, and it uses the same candidate names and socle condition.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And triangle53_4.Top < socle1.Top - triangle1_1.Height Then

                                'si le nouveau triangle est proche de la position du ctrl
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                ' Here the placed triangle's 'g' edge is queried, and every
                                ' couleur from 1 to 4 accepts it.
                                Call couleur_triangle()
                                ' The slot is 30 px left of ctrl. With ctrl at Left 100 and Top
                                ' 200, a drop at Left 65 and Top 208 gives 65 - 70 = -5 and 8,
                                ' both within 10, and is accepted.
                                If triangle53_4.Top - ctrl.Top <= 10 And triangle53_4.Top - ctrl.Top >= -10 And triangle53_4.Left - (ctrl.Left - 30) <= 10 And triangle53_4.Left - (ctrl.Left - 30) >= -10 Then

                                    'si le triangle placé à le bon bord
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' chiffre2g keeps the placed triangle's value for row 1,
                                        ' paired later with chiffre1d.
                                        chiffre2g = chiffreg
                                        'le triangle s'enclenche devant le bon bord
                                        triangle53_4.Top = ctrl.Top
                                        ' The piece snaps exactly 30 px left of ctrl and is then
                                        ' disabled to mark it as placed.
                                        triangle53_4.Left = ctrl.Left - 30
                                        triangle53_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        ' Wrong edge: the piece is returned to triangle53_1 and
                                        ' the handler ends without a calculation.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next

            Next

            'si le triangle est placé à droite d'un triangle

            If trg2 = 1 Then
                ' Case 2, second edge: a placed odd triangle exactly 30 px left of the snapped
                ' piece, which is 60 px left of the triangle it snapped to. Its 'd' edge must have
                ' couleur 3 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    ' The far-left triangle's 'd' edge is queried; a match needs
                                    ' exact Left and Top because the piece is already snapped.
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    'si le nouveau triangle est proche de la position du ctrl
                                    If (triangle53_4.Left - 30) = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                        'si le triangle placé à le bon bord
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2, and
                                            ' trd2 switches that row on.
                                            chiffre3d = chiffred
                                            'le triangle s'enclenche devant le bon bord
                                            trd2 = 1
                                        Else
                                            ' Rejection after a snap: the position is reset and
                                            ' Enabled restored, so the piece no longer counts as
                                            ' placed.
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'si le triangle est placé sous un triangle
            If trg2 = 1 Then
                ' Case 2, third edge: the same test as in case 1. It needs a placed triangle
                ' exactly 53 px above whose 'b' edge has couleur 1 or 4, and it stores the value
                ' in the same chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    ' Only couleur 1 or 4 on this 'b' edge accepts the drop.
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()

                                    'si le nouveau triangle est proche de la position du ctrl
                                    If (triangle53_4.Top - 53) = ctrl3.Top And triangle53_4.Left = ctrl3.Left Then
                                        'si le triangle placé à le bon bord
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            ' trh2 switches row 3 on for the case 2 window.
                                            chiffre4b = chiffreb
                                            'le triangle s'enclenche devant le bon bord
                                            trh2 = 1
                                        Else

                                            ' Rollback after a snap, as in the other edge checks.
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If


            'si le triangle n'est jamais placé

            For h = 1 To 61
                ' The same overlap check against placed even-indexed triangles as in case 1,
                ' excluding this piece itself.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                'si le nouveau triangle est proche de la position du ctrl
                                If (triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_4")) Then
                                    ' The spot is occupied: the piece is returned and re-enabled,
                                    ' and the handler ends with no window and no count.
                                    triangle53_4.Enabled = True
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    triangle53_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            'calculs

            If trg2 = 1 Then
                ' Case 2 calculations mirror case 1 with the sides swapped: row 1 pairs chiffre2g
                ' with chiffre1d, row 2 chiffre3d with chiffre1g, and row 3 chiffre4b with
                ' chiffre1h.
                Dim _calculseul As New calculseul
                _calculseul.Show()

                If operation = 1 Then
                    ' Addition keeps the placed triangle's value first.
                    _calculseul.chiffre1.Text = chiffre2g
                    _calculseul.chiffre2.Text = chiffre1d
                    _calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger value first for subtraction, e.g. chiffre2g = 2 and chiffre1d = 1
                    ' give 2 - 1.
                    If chiffre2g > chiffre1d Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d

                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g

                    End If
                    _calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, 1 or 2 with equal chance.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d

                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g

                    End If

                    _calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        _calculseul.chiffre1.Text = chiffre2g
                        _calculseul.chiffre2.Text = chiffre1d

                    Else
                        _calculseul.chiffre1.Text = chiffre1d
                        _calculseul.chiffre2.Text = chiffre2g

                    End If

                    _calculseul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the triangle further left was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        _calculseul.chiffre3.Text = chiffre3d
                        _calculseul.chiffre4.Text = chiffre1g
                        _calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If
                        _calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If

                        _calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If

                        _calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the triangle above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        _calculseul.chiffre5.Text = chiffre4b
                        _calculseul.chiffre6.Text = chiffre1h
                        _calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            _calculseul.chiffre5.Text = chiffre4b
                            _calculseul.chiffre6.Text = chiffre1h

                        Else
                            _calculseul.chiffre5.Text = chiffre1h
                            _calculseul.chiffre6.Text = chiffre4b

                        End If
                        _calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre5.Text = chiffre4b
                            _calculseul.chiffre6.Text = chiffre1h

                        Else
                            _calculseul.chiffre5.Text = chiffre1h
                            _calculseul.chiffre6.Text = chiffre4b

                        End If

                        _calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            _calculseul.chiffre5.Text = chiffre4b
                            _calculseul.chiffre6.Text = chiffre1h

                        Else
                            _calculseul.chiffre5.Text = chiffre1h
                            _calculseul.chiffre6.Text = chiffre4b

                        End If

                        _calculseul.signe3.Text = ":"
                    End If

                End If

                ' Unused rows get '/' and a disabled result, as in case 1.
                If trd2 = 0 Then
                    _calculseul.chiffre3.Text = "/"
                    _calculseul.chiffre4.Text = "/"
                    _calculseul.resultat2.Text = "/"
                    _calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    _calculseul.chiffre5.Text = "/"
                    _calculseul.chiffre6.Text = "/"
                    _calculseul.resultat3.Text = "/"
                    _calculseul.resultat3.Enabled = False
                End If

                ' The total box is disabled when only row 1 is in use.
                If trd2 = 0 And trh2 = 0 Then
                    _calculseul.total.Text = "/"
                    _calculseul.total.Enabled = False
                End If

                'calcul série de nombres identiques
                If chiffremultiple = 1 Then
                    ' Repeated-number notation follows the same rule as in case 1.
                    _calculseul.m1.Text = nombrechiffre & " x"
                    _calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        _calculseul.m3.Text = nombrechiffre & " x"
                        _calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        _calculseul.m5.Text = nombrechiffre & " x"
                        _calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        'Si le triangle n'est placé ni à gauche, ni à droite

        If trg1 = 0 And trg2 = 0 Then
            ' Case 3, piece below a placed triangle. It is tried only when neither side case
            ' snapped.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And triangle53_4.Top < socle1.Top - triangle1_1.Height Then

                                'si le nouveau triangle est proche de la position du ctrl
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                ' Only the upper triangle's 'b' edge matters for this case.
                                Call couleur_triangle()

                                ' The target slot is 53 px below ctrl at the same Left. With ctrl
                                ' at Top 200 and Left 100, a drop at Top 260 and Left 94 gives 260
                                ' - 200 - 53 = 7 and -6, both within 10, and is accepted.
                                If triangle53_4.Top - ctrl.Top - 53 <= 10 And triangle53_4.Top - ctrl.Top - 53 >= -10 And triangle53_4.Left - ctrl.Left <= 10 And triangle53_4.Left - ctrl.Left >= -10 Then

                                    'si le triangle placé à le bon bord
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        ' couleur 1 or 4 accepts the edge. chiffre2b keeps the
                                        ' upper triangle's value for row 1, paired with chiffre1h,
                                        ' and the piece then snaps to ctrl.Top + 53.
                                        chiffre2b = chiffreb
                                        'le triangle s'enclenche devant le bon bord
                                        triangle53_4.Top = ctrl.Top + 53
                                        triangle53_4.Left = ctrl.Left
                                        triangle53_4.Enabled = False
                                        ' trg3 marks case 3 as snapped; Enabled was set to False
                                        ' just before, marking the piece as placed.
                                        trg3 = 1
                                    Else

                                        ' Wrong edge: the piece goes back to triangle53_1 and the
                                        ' handler ends.
                                        triangle53_4.Top = triangle53_1.Top
                                        triangle53_4.Left = triangle53_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next

                Next

            Next
            'si le triangle est placé à droite d'un triangle

            If trg3 = 1 Then
                ' Case 3, second edge: a placed odd triangle exactly 30 px to the left at the same
                ' Top. Its 'd' edge needs couleur 3 or 4, and a match fills chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    'si le nouveau triangle est proche de la position du ctrl
                                    If (triangle53_4.Left - 30) = ctrl2.Left And triangle53_4.Top = ctrl2.Top Then
                                        'si le triangle placé à le bon bord
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            'le triangle s'enclenche devant le bon bord
                                            trd3 = 1
                                        Else
                                            ' Rollback after a snap: the position is reset and
                                            ' Enabled restored.
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            'si le triangle est placé à gauche d'un triangle
            If trg3 = 1 Then
                ' Case 3, third edge: the test looks at a placed triangle exactly 30 px to the
                ' right (Left + 30) at the same Top. Its 'g' edge accepts couleur 1 to 4, and a
                ' match fills chiffre4g and trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()

                                    'si le nouveau triangle est proche de la position du ctrl
                                    If (triangle53_4.Left + 30 = ctrl3.Left And triangle53_4.Top = ctrl3.Top) Then
                                        'si le triangle placé à le bon bord
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            'le triangle s'enclenche devant le bon bord
                                            trh3 = 1
                                        Else

                                            ' Rollback after a snap, as in the other cases.
                                            triangle53_4.Top = triangle53_1.Top
                                            triangle53_4.Left = triangle53_1.Left
                                            triangle53_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'si le triangle n'est jamais placé

            For h = 1 To 61
                ' Overlap check against placed even-indexed triangles. When nothing has snapped,
                ' this is the third time that check runs in this handler.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                'si le nouveau triangle est proche de la position du ctrl
                                If (triangle53_4.Top = ctrl4.Top And triangle53_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle53_4")) Then
                                    triangle53_4.Enabled = True
                                    triangle53_4.Top = triangle53_1.Top
                                    triangle53_4.Left = triangle53_1.Left
                                    triangle53_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next

            'calculs

            If trg3 = 1 Then
                ' Case 3 calculations: row 1 pairs chiffre2b with chiffre1h, row 2 chiffre3d with
                ' chiffre1g, and row 3 chiffre4g with chiffre1d. Each row follows the operation
                ' rules used above.
                Dim _calculseul As New calculseul
                _calculseul.Show()

                If operation = 1 Then
                    ' Addition keeps the upper triangle's value first.
                    _calculseul.chiffre1.Text = chiffre2b
                    _calculseul.chiffre2.Text = chiffre1h
                    _calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        _calculseul.chiffre1.Text = chiffre2b
                        _calculseul.chiffre2.Text = chiffre1h

                    Else
                        _calculseul.chiffre1.Text = chiffre1h
                        _calculseul.chiffre2.Text = chiffre2b

                    End If
                    _calculseul.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculseul.chiffre1.Text = chiffre2b
                        _calculseul.chiffre2.Text = chiffre1h

                    Else
                        _calculseul.chiffre1.Text = chiffre1h
                        _calculseul.chiffre2.Text = chiffre2b

                    End If

                    _calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        _calculseul.chiffre1.Text = chiffre2b
                        _calculseul.chiffre2.Text = chiffre1h

                    Else
                        _calculseul.chiffre1.Text = chiffre1h
                        _calculseul.chiffre2.Text = chiffre2b

                    End If

                    _calculseul.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        _calculseul.chiffre3.Text = chiffre3d
                        _calculseul.chiffre4.Text = chiffre1g
                        _calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If
                        _calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If

                        _calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            _calculseul.chiffre3.Text = chiffre3d
                            _calculseul.chiffre4.Text = chiffre1g

                        Else
                            _calculseul.chiffre3.Text = chiffre1g
                            _calculseul.chiffre4.Text = chiffre3d

                        End If

                        _calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        _calculseul.chiffre5.Text = chiffre4g
                        _calculseul.chiffre6.Text = chiffre1d
                        _calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            _calculseul.chiffre5.Text = chiffre4g
                            _calculseul.chiffre6.Text = chiffre1d

                        Else
                            _calculseul.chiffre5.Text = chiffre1d
                            _calculseul.chiffre6.Text = chiffre4g

                        End If
                        _calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculseul.chiffre5.Text = chiffre4g
                            _calculseul.chiffre6.Text = chiffre1d

                        Else
                            _calculseul.chiffre5.Text = chiffre1d
                            _calculseul.chiffre6.Text = chiffre4g

                        End If

                        _calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            _calculseul.chiffre5.Text = chiffre4g
                            _calculseul.chiffre6.Text = chiffre1d

                        Else
                            _calculseul.chiffre5.Text = chiffre1d
                            _calculseul.chiffre6.Text = chiffre4g

                        End If

                        _calculseul.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour show '/' and have their result boxes disabled.
                If trd3 = 0 Then
                    _calculseul.chiffre3.Text = "/"
                    _calculseul.chiffre4.Text = "/"
                    _calculseul.resultat2.Text = "/"
                    _calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    _calculseul.chiffre5.Text = "/"
                    _calculseul.chiffre6.Text = "/"
                    _calculseul.resultat3.Text = "/"
                    _calculseul.resultat3.Enabled = False
                End If

                ' With only row 1 in use, the total box is disabled too.
                If trd3 = 0 And trh3 = 0 Then
                    _calculseul.total.Text = "/"
                    _calculseul.total.Enabled = False
                End If

                'calcul série de nombres identiques
                If chiffremultiple = 1 Then
                    ' Repeated-number notation for the active rows, as in the other cases.
                    _calculseul.m1.Text = nombrechiffre & " x"
                    _calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        _calculseul.m3.Text = nombrechiffre & " x"
                        _calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        _calculseul.m5.Text = nombrechiffre & " x"
                        _calculseul.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If

        ' No case snapped and no earlier exit happened, so the piece returns to triangle53_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_4.Top = triangle53_1.Top
            triangle53_4.Left = triangle53_1.Left
        End If

        ' Each snap adds one to compteurtriangle, which is shown in compteur. Rejected drops leave
        ' earlier through Exit Sub and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
