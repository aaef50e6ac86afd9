' Handles release of the mouse on the draggable piece triangle1_4, whose edge digits are fixed
' here at 6 (g), 5 (d) and 3 (h). A right-button release swaps it for triangle1_5. Any other
' release tests the piece against the disabled pieces in Panel1 to see whether it snaps beside
' one. Three placements are tried in strict order (just right of an anchor, just left of it, then
' 53 pixels below it), each only if the earlier ones failed, and each checks the facing edge
' colour through couleur_triangle before reading digits through chiffrage. After a snap, extra
' neighbours are looked up at exact offsets, an occupied slot is refused, and a calculseul form is
' opened with one line per matched edge pair; any rejection sends the piece back to triangle1_1's
' position and leaves the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle1_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_4.MouseUpEvent
        'ce code se produit lorsque l'utilisateur reléve le bouton de la souris  après avoir cliqué sur un triangle
        'ici je decris l'action produite lorsque l'utilisateur active le triangle numéro quatre
        'actions realisées lors du clic droit bouton de la souris
        If e.button = 2 Then
            triangle1_4.Visible() = False
            triangle1_5.Visible() = True
            triangle1_5.BringToFront()
            Exit Sub

        End If
        ' _mouseDown is cleared only for the left button; any other button value still falls
        ' through into the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not local, so each release starts by clearing them; without this, a
        ' match from an earlier drop would leave trg1, trg2 or trg3 at 1 and reopen the
        ' calculation form. Suffix 1 is the right-of-anchor placement, 2 the left and 3 the below
        ' placement; trg marks the anchor match, trd and trh the two extra neighbour matches of
        ' that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge digits, g = 6, d = 5 and h = 3; each is paired with the facing
        ' digit of a neighbour when the calculation form is filled.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1h = 3
        ' First placement: the piece is tried just to the right of an anchor. Only names with a
        ' first index from 1 to 61 and an odd second index (1, 3, 5) can be anchors, so up to 183
        ' names are built, each compared with every control in Panel1.
        For a = 1 To 61
            'cette ligne est la ligne du haut
            For b = 1 To 5 Step 2
                ' Builds a name such as triangle12_3; it is matched by Name against Panel1's
                ' controls only, so controls outside Panel1 are never considered.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and the drop only counts
                        ' while the piece's Top is above socle1's Top minus one piece height, so a
                        ' drop on or near socle1 matches nothing here.
                        If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of triangle, so
                            ' triangle12_3 gives coul12_3d; the length 12 just covers any suffix.
                            ' couleur1 must be set first because couleur_triangle takes no
                            ' arguments, and couleur is read right after it.
                            couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "d"
                            Call couleur_triangle()
                            ' Tolerance test: the drop must lie within 10 pixels vertically of the
                            ' anchor and within 10 pixels horizontally of the anchor's Left plus
                            ' 30. Example: anchor at Left 200, Top 100 and a drop at Left 235, Top
                            ' 95 give 235 - 230 = 5 and 95 - 100 = -5, both inside, so it matches.
                            If (triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10) And (triangle1_4.Left - (ctrl.Left + 30) <= 10 And triangle1_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 on the anchor's d side accepts the piece;
                                ' any other value on an anchor within tolerance rejects the whole
                                ' drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called with chiffre naming the same d side;
                                    ' chiffred is then copied into chiffre2d, the anchor digit
                                    ' used on the first line of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snaps the piece to exactly 30 pixels right of the anchor at
                                    ' the same Top; the later neighbour tests use exact equality,
                                    ' so they rely on this snap. The loop keeps running, so
                                    ' remaining anchors are still tested against the snapped
                                    ' position.
                                    triangle1_4.Top = ctrl.Top
                                    triangle1_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' loops look for in other pieces.
                                    triangle1_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A colour mismatch returns the piece to triangle1_1's
                                    ' position and ends the handler, so the counter at the end is
                                    ' not incremented.
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' With the piece snapped right of an anchor, looks for a placed piece exactly 30 pixels
        ' further right at the same Top, whose g side faces the piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                'cette ligne est la ligne du haut
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix plus g, e.g. triangle7_5 giving coul7_5g, names the
                                ' neighbour's g side for couleur_triangle and, if accepted, for
                                ' chiffrage.
                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "g"

                                Call couleur_triangle()
                                ' Exact comparison with no tolerance: the piece's Left has already
                                ' been snapped, so a neighbour placed by the same snapping rule
                                ' lines up to the pixel.
                                If (triangle1_4.Left + 30) = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then


                                    ' Accepted g-side colours are 3 or 4; a neighbour with any
                                    ' other value undoes the placement, sending the piece back and
                                    ' re-enabling it.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "g"

                                        Call chiffrage()

                                        ' chiffre3g pairs with the piece's own d digit (chiffre1d)
                                        ' on the second line of the form.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Then looks for a placed piece whose Top is exactly 53 smaller (higher on screen) at the
        ' same Left; its b side faces the piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                'cette ligne est la ligne du haut
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If (triangle1_4.Top - 53) = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then

                                    ' The b side is accepted for couleur 1 or 4; otherwise the
                                    ' piece returns to the start and is re-enabled.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"


                                        Call chiffrage()

                                        ' chiffre4b pairs with the piece's h digit (chiffre1h) on
                                        ' the third line of the form.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Runs whether or not a placement matched: if a disabled piece with an even second index
        ' (2, 4, 6) already sits at exactly the piece's Top and Left, the drop is refused.
        ' triangle1_4 itself belongs to this set, hence the name exclusion.
        For h = 1 To 61
            'cette ligne est la ligne du haut
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Equality is exact, so this catches a snap onto a slot already held
                            ' by an even-indexed piece; the piece is re-enabled and sent back.
                            If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then
                                triangle1_4.Enabled = True

                                triangle1_4.Top = triangle1_1.Top
                                triangle1_4.Left = triangle1_1.Left
                                triangle1_4.Enabled = True

                                Exit Sub

                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Only a successful right-of-anchor placement opens the form here, and only after both
        ' neighbour checks and the occupied-slot check have passed.
        If trg1 = 1 Then
            ' calcul2 is a new form instance on each such drop; nothing here closes an earlier
            ' one.
            Dim calcul2 As New calculseul
            calcul2.Show()
            ' Timer2 is started and valide set to 1 once the form is shown.
            Timer2.Enabled = True


            valide.Text = "1"

            valide.Text = "1"


            ' operation selects how each line is filled; for 1 (+) the anchor digit always goes
            ' first.
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For 2 (-) the larger digit goes first, e.g. chiffre2d = 2 and chiffre1g = 6 give
                ' 6 - 2; on equal values the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For 3 (x) the order is random: Rnd returns a value in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2, and 1 keeps the anchor digit first. Randomize reseeds before each
                ' draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If


                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For 4 (:) the order follows the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If

                calcul2.signe1.Text = ":"

            End If
            ' The second line is filled only if the right-hand neighbour matched, pairing
            ' chiffre3g with chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If

                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g

                    End If
                    calcul2.signe2.Text = ":"

                End If

            End If
            ' The third line is filled only if the piece above matched, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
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
            ' An unmatched neighbour blanks its line with / and disables its result box, so only
            ' lines that exist can be answered.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' With neither extra line present the total box is blanked and disabled as well,
            ' leaving only the first line.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand on each filled line gets a label of
            ' nombrechiffre followed by x; lines blanked above get no label.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = CStr(nombrechiffre) + " x"
                calcul2.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = CStr(nombrechiffre) + " x"
                    calcul2.m4.Text = CStr(nombrechiffre) + " x"

                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = CStr(nombrechiffre) + " x"
                    calcul2.m6.Text = CStr(nombrechiffre) + " x"
                End If

            End If
        End If


        ' Second placement, tried only if the first found nothing: the piece is tested just to the
        ' left of an anchor, around the anchor's Left minus 30.
        If trg1 = 0 Then
            'ici je teste si l'utilisateur a depose le triangle a gauche
            For a = 1 To 61

                'cette ligne est la ligne du haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Same plus-or-minus 10 window, mirrored: an anchor at Left 200,
                                ' Top 100 and a drop at Left 165, Top 108 give 165 - 170 = -5 and
                                ' 8, so it matches and snaps to Left 170, Top 100.
                                If (triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10) And ((triangle1_4.Left - (ctrl.Left - 30)) <= 10 And triangle1_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's g side faces the piece here, so couleur 3 or 4
                                    ' is required.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "g"

                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle1_4.Top = ctrl.Top
                                        triangle1_4.Left = ctrl.Left - 30
                                        triangle1_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this left placement.
                                        gauche = 1
                                    Else
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' The extra side neighbour is looked up exactly 30 pixels left of the snapped piece;
            ' its d side must be couleur 2 or 4, and its digit becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    'cette ligne est la ligne du haut
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If ((triangle1_4.Left - 30) = ctrl2.Left And triangle1_4.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next


                Next
            End If
            ' The piece above is checked exactly as in the first placement, again storing its
            ' digit in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    'cette ligne est la ligne du haut
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If (triangle1_4.Top - 53) = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "b"

                                            Call chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else


                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same occupied-slot check as after the first placement.
            For h = 1 To 61
                'cette ligne est la ligne du haut
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then
                                    triangle1_4.Enabled = True

                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'ici je detertmine si l'utilisateur a fini le calcul
            If trg2 = 1 Then
                ' Form filling mirrors the first placement but pairs the anchor's g digit
                ' (chiffre2g) with the piece's d digit.
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True


                valide.Text = "1"

                valide.Text = "1"


                ' Operand order rules are the same as in the first placement: anchor first for +,
                ' larger first for - and :, random for x.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                ' Second line: the left neighbour's chiffre3d against the piece's chiffre1g.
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
                ' Third line: chiffre4b against chiffre1h, filled only when the piece above
                ' matched.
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
                ' Blanking of missing lines and the multiplier labels follow the first placement's
                ' rules, here driven by trd2 and trh2.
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
                    calcul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul2.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If
        End If
        ' Third placement, tried only when neither side placement matched: the piece is tested
        ' below an anchor, with its Top around the anchor's Top plus 53 and the same Left.
        If trg1 = 0 And trg2 = 0 Then
            'ici je teste si l'utilisateur a depose le triangle a milieu 
            For a = 1 To 61

                'cette ligne est la ligne du haut
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and a drop at Left 204, Top
                                ' 150 give 150 - 100 - 53 = -3 and 204 - 200 = 4, both within 10,
                                ' so the piece snaps to Top 153, Left 200.
                                If (triangle1_4.Top - ctrl.Top - 53 <= 10 And triangle1_4.Top - ctrl.Top - 53 >= -10) And (triangle1_4.Left - ctrl.Left <= 10 And triangle1_4.Left - ctrl.Left >= -10) Then
                                    ' The anchor's b side must be couleur 1 or 4; otherwise the
                                    ' piece returns to the start and the handler ends.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle, 9, 12) + "b"

                                        Call chiffrage()
                                        ' chiffre2b holds the anchor's b digit and pairs with the
                                        ' piece's h digit on the first line.
                                        chiffre2b = chiffreb
                                        triangle1_4.Top = ctrl.Top + 53
                                        triangle1_4.Left = ctrl.Left

                                        triangle1_4.Enabled = False
                                        trg3 = 1


                                    Else

                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' Side neighbours are checked at exact offsets from the snapped piece: one 30 pixels
            ' left (d side, chiffre3d, trd3) and one 30 pixels right (g side, chiffre4g, trh3).
            If trg3 = 1 Then
                For c = 1 To 61

                    'cette ligne est la ligne du haut
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If ((triangle1_4.Left - 30) = ctrl2.Left And triangle1_4.Top = ctrl2.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle2, 9, 12) + "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True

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
                For f = 1 To 61
                    'cette ligne est la ligne du haut
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    ' Exact match 30 pixels to the right at the same Top; its g
                                    ' side must be couleur 3 or 4, otherwise the piece returns to
                                    ' the start and is re-enabled.
                                    If (triangle1_4.Left + 30) = ctrl3.Left And triangle1_4.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Microsoft.VisualBasic.Mid(triangle3, 9, 12) + "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same occupied-slot check as in the other placements.
            For h = 1 To 61
                'cette ligne est la ligne du haut
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True

                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form's lines pair the anchor's b digit with the piece's h digit, the left
            ' neighbour's d digit with the piece's g digit, and the right neighbour's g digit with
            ' the piece's d digit.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True


                valide.Text = "1"

                valide.Text = "1"


                ' Operand order for each operation follows the rules described for the first
                ' placement.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Second line: the left neighbour's chiffre3d against chiffre1g.
                If trd3 = 1 Then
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
                ' Third line: the right neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' trd3 and trh3 drive the blanking and multiplier labels here, in the same way as
                ' in the other placements.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) + " x"
                    calcul2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) + " x"
                        calcul2.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) + " x"
                        calcul2.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If

            End If
        End If
        ' No placement matched, including any drop on or near socle1, which no anchor test
        ' accepts, so the piece goes back to triangle1_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle1_4.Top = triangle1_1.Top
            triangle1_4.Left = triangle1_1.Left
        End If



        ' Each snap that passed every check adds one to compteurtriangle and shows it in compteur;
        ' the early exits above skip this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
