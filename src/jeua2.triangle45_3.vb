' Handles the release of the draggable triangle piece triangle45_3 on a board held in Panel1. A
' right click swaps it for triangle45_4; a left release tries to snap it beside a placed piece and
' open a calculseul exercise window built from the touching edges. Placement is tried three ways:
' right of an anchor, left of it, then above it, and each later try runs only when the earlier
' ones found no anchor. Every try scans controls named triangle<n>_<even> for disabled pieces,
' reads each neighbour edge's number through couleur1/couleur_triangle and chiffre/chiffrage, and
' records hits in the trg/trd/trh flags. A refused colour or an occupied spot sends the piece back
' to triangle45_2's position and ends the handler; an accepted placement raises the placed-piece
' counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the released button, then for any button other than 2 decides where triangle45_3 lands
    ''' by comparing its Top/Left with the placed pieces. It returns early whenever a placement is
    ''' refused, so the exercise window opens only after the colour and overlap checks for that
    ''' placement have all passed.
    ''' </summary>
    Private Sub triangle45_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_3.MouseUpEvent
        ' Button value 2 places nothing: the piece is hidden, triangle45_4 is shown on top
        ' instead, and the handler ends before any flag is touched.
        If e.button = 2 Then
            triangle45_3.Visible = False
            triangle45_4.Visible = True
            triangle45_4.BringToFront()
            Exit Sub
        End If

        ' Value 1 clears _mouseDown; other button values leave it as it is but still run all the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' For each try (1 right of an anchor, 2 left of it, 3 above it), trg marks the anchor, trd
        ' a side neighbour and trh a neighbour 53 px below. These flags are not declared in this
        ' handler, and every decision further down reads them, so they are zeroed on each release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the three numbers triangle45_3 brings to the exercises. chiffre1g is paired
        ' with a neighbour read through a 'd' key, chiffre1d with one read through a 'g' key, and
        ' chiffre1b with one read through an 'h' key.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 8

        ' First try: each placed piece is an anchor, and triangle45_3 would sit on its right. Only
        ' suffixes 2, 4 and 6 are scanned, so triangle12_4 is a candidate while odd-suffixed
        ' names, triangle45_3 among them, never are.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Panel1.Controls is walked in full for each of the 183 generated names (61
                ' numbers times 3 suffixes). A name with no matching control simply produces no
                ' hit.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already on the board, the same
                        ' state triangle45_3 takes when it snaps below. The Top test also drops
                        ' anchors whose Top is not above socle1's Top minus one triangle1_1
                        ' height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 strips the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. The length 12 only has to
                            ' reach the end of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is tested right after this call, so couleur1 has to be
                            ' assigned first. The colour is read for every placed anchor, before
                            ' the distance test.
                            couleur_triangle()
                            ' The snap zone spans 10 px each way around the spot 30 px right of
                            ' the anchor. Example: an anchor at Left 160, Top 95 and a drop at
                            ' Left 187, Top 100 give differences of -3 and 5, both inside, so the
                            ' piece moves to Left 190, Top 95.
                            If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= -10 And triangle45_3.Left - (ctrl.Left + 30) <= 10 And triangle45_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour 1 or 4 on the anchor's 'd' side is accepted. Any
                                ' other value inside the snap zone refuses the drop at once
                                ' instead of trying further anchors.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage runs after chiffre is set, and its chiffred result
                                    ' becomes chiffre2d, the number that row 1 of the window pairs
                                    ' with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is put on the exact spot, so the neighbour
                                    ' searches below can use exact equality instead of a
                                    ' tolerance.
                                    triangle45_3.Top = ctrl.Top
                                    triangle45_3.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; trg1 then enables the
                                    ' neighbour searches and the first exercise window.
                                    triangle45_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Refused drop: the piece goes back to triangle45_2's
                                    ' position. Nothing has been counted yet, so the handler can
                                    ' stop here.
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Side neighbour for the first try: a placed piece exactly 30 px right of the snapped
        ' position, on the same Top.
        If trg1 = 1 Then ' recherche du triangle vert de gauche
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle45_3.Left + 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                    ' On the 'g' side, colours 1 to 4 are accepted; anything else
                                    ' undoes the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled is restored here because the anchor scan had
                                        ' already disabled the piece when it snapped.
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' Lower neighbour for the first try: a placed piece with the same Left whose Top is
        ' exactly 53 px greater, read through its 'h' key and accepted for colour 2 or 4.
        If trg1 = 1 Then ' recherche du triangle jaune du haut

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        triangle45_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' This overlap check runs whether or not an anchor was found. A placed piece with an odd
        ' suffix (1, 3 or 5) at exactly the same Top and Left means the spot is taken. The piece
        ' is then returned and re-enabled before any window opens or the counter moves.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle45_3 has an odd suffix and always matches its own
                            ' coordinates, so the name test keeps it from counting as its own
                            ' overlap.
                            Dim ger = triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3"
                            If ger = True Then

                                triangle45_3.Enabled = True
                                triangle45_3.Top = triangle45_2.Top
                                triangle45_3.Left = triangle45_2.Left
                                triangle45_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created and shown for each accepted first-try placement. Row
        ' 1 comes from the anchor; rows 2 and 3 are filled only when their neighbour was found.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            ' operation chooses the exercise type for every row in the same way. Any value other
            ' than 1 to 4 fills no operands or signs, so the window keeps whatever its fields
            ' start with.
            If operation = 1 Then 'addition
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction
                ' For subtraction, the value that compares larger goes first: with chiffre2d = 5
                ' and chiffre1g = 2 the row reads 5 - 2. When the two are equal, the Else branch
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Int(2 * Rnd() + 1) gives 1 or 2, because Rnd returns a value from 0 up to but
                ' not including 1. Rnd = 0.3 gives Int(1.6) = 1 and the anchor's number goes
                ' first; Rnd = 0.7 gives Int(2.4) = 2 and the order is swapped.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then 'division
                ' Division orders its operands the way subtraction does: the value that compares
                ' larger goes first, and equal values put chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' **********************************pour de triangle droit du haut vert

            If trd1 = 1 Then

                ' Row 2 pairs the right neighbour's 'g' number chiffre3g with chiffre1d, using the
                ' same ordering rule per operation as row 1.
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

            'pour triangle haut droit jaune

            If trh1 = 1 Then

                ' Row 3 pairs the lower neighbour's 'h' number chiffre4h with chiffre1b under the
                ' same rules.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If


            End If


            ' A row without a neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled.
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

            ' The total is disabled only when both extra rows are empty; with at least one
            ' neighbour it stays as the form provides it.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operand labels of each filled row get nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Rows without a neighbour keep their
            ' labels.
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


        ' Second try, reached only when the first try found no anchor. Each placed piece is now an
        ' anchor with triangle45_3 on its left, read through the anchor's 'g' key.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10 px zone, now centred 30 px left of the anchor. An
                                ' anchor at Left 160, Top 95 and a drop at Left 133, Top 92 give
                                ' differences of 3 and -3, so the piece snaps to Left 130, Top 95.
                                If triangle45_3.Top - ctrl.Top <= 10 And triangle45_3.Top - ctrl.Top >= -10 And triangle45_3.Left - (ctrl.Left - 30) <= 10 And triangle45_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_3.Top = ctrl.Top
                                        triangle45_3.Left = ctrl.Left - 30
                                        triangle45_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Side neighbour for the second try: a placed piece exactly 30 px to the left on the
            ' same Top. It is read through its 'd' key, accepted for colour 1 or 4, and fills
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            'pour la couleur verte triangle de droite du haut(on a deja fait celle de gauche)

            If trg2 = 1 Then

                ' The lower neighbour for the second try is found and checked exactly as in the
                ' first try, by the same 53 px rule, and fills chiffre4h and trh2.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle45_3.Top + 53 = ctrl3.Top And triangle45_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
                'c'est la fin de la recherche des cases triangle verte vers la droite et vers le haut le triangle2 est terminé

            End If
            ' The overlap check is repeated because the second try may have moved the piece to a
            ' new spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim ger = triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3"
                                If ger = True Then
                                    triangle45_3.Enabled = True
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    triangle45_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second-try window: row 1 pairs the anchor's 'g' number chiffre2g with chiffre1d, row
            ' 2 the left neighbour's chiffre3d with chiffre1g, and row 3 chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul2 As calculseul
                calcul2 = New calculseul
                calcul2.Show()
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

                'pour la couleur droite verte du haut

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
                        ' Each multiplication row draws its own random order, so rows in one
                        ' window can show the piece's number in different positions.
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

                'triangle haut droit jaune

                If trh2 = 1 Then


                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If


                ' Empty rows, the total and the multiplier labels of this window follow the same
                ' rules as the first window.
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
        ' Third try, only when neither side placement happened. The anchor lies below, and
        ' triangle45_3 would rest 53 px higher with the same Left, read through the anchor's 'h'
        ' key and accepted for colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The + 53 moves the zone centre 53 px above the anchor. An anchor
                                ' at Left 160, Top 200 and a drop at Left 158, Top 150 give 150 -
                                ' 200 + 53 = 3 and -2, both within 10, so the piece snaps to Top
                                ' 147, Left 160.
                                If triangle45_3.Top - ctrl.Top + 53 <= 10 And triangle45_3.Top - ctrl.Top + 53 >= -10 And triangle45_3.Left - ctrl.Left <= 10 And triangle45_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_3.Top = ctrl.Top - 53
                                        triangle45_3.Left = ctrl.Left
                                        triangle45_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_3.Top = triangle45_2.Top
                                        triangle45_3.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The third try searches side neighbours on the same Top. This first search looks 30
            ' px to the left through the 'd' key, accepts colour 1 or 4, and fills chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle45_3.Left - 30 = ctrl2.Left And triangle45_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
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
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    ' The second search looks 30 px to the right through the 'g'
                                    ' key and accepts colours 1 to 4. A hit fills chiffre3g and
                                    ' sets the same trd3 flag as the left-hand search.
                                    If triangle45_3.Left + 30 = ctrl3.Left And triangle45_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_3.Top = triangle45_2.Top
                                            triangle45_3.Left = triangle45_2.Left
                                            triangle45_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more, for the position chosen by the third try.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim ger = triangle45_3.Top = ctrl4.Top And triangle45_3.Left = ctrl4.Left And ctrl4.Name <> "triangle45_3"
                                If ger = True Then

                                    triangle45_3.Enabled = True
                                    triangle45_3.Top = triangle45_2.Top
                                    triangle45_3.Left = triangle45_2.Left
                                    triangle45_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Third-try window: row 1 pairs the anchor's 'h' number chiffre2h with chiffre1b,
            ' ordered per operation as in the other windows.
            If trg3 = 1 Then
                Dim calcul3 As calculseul
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' **********************************pour de triangle droit du haut jaune

                If trd3 = 1 Then

                    ' Row 2 pairs chiffre3d with chiffre1g under the usual ordering rules.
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

                'pour triangle haut droit jaune

                If trh3 = 1 Then
                    ' Row 3 is filled from chiffre4h and chiffre1b when trh3 is 1, by the same
                    ' rules as the other windows.
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If


                ' Blanking of empty rows and the total follows the first window's rules.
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

        ' Any accepted placement raises compteurtriangle by one and shows it in compteur. Refused
        ' drops have already left through Exit Sub, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If
        ' With no anchor in any of the three tries, the piece returns to triangle45_2's position.
        ' It was never disabled on this path, so Enabled is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_3.Top = triangle45_2.Top
            triangle45_3.Left = triangle45_2.Left
        End If


    End Sub
End Class
