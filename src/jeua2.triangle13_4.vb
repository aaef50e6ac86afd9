' Handles the release of the tile triangle13_4 on Panel1. It tries to snap the tile against a tile
' already placed, checks that each pair of touching edges has compatible colour codes, and opens a
' calculseul window whose three rows pair the tile's own edge numbers with numbers read from its
' neighbours. Three placement modes are tried in order: to the right of a placed tile, to its
' left, then below it, and each later mode runs only if the earlier ones did not snap. The flags
' trg1..trh3 and the chiffre* values are shared by all the scans, so they are reset at the start
' of every release. A rejected placement sends the tile back to triangle13_1's position and leaves
' the handler, while a successful one increments the placed-tile counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle13_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_4.MouseUpEvent
        ' Button 2 is the right button: it swaps this tile for triangle13_5. The handler leaves
        ' here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle13_4.Visible = False
            triangle13_5.Visible = True
            triangle13_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown, but any button other than 2 still goes on to
            ' the placement checks below.
            _mouseDown = False
        End If
        ' All nine link flags are cleared so that a neighbour found on an earlier release cannot
        ' carry over into this one. The flags ending in 1 belong to the right-of mode, 2 to the
        ' left-of mode and 3 to the below mode, and in each mode the g, d and h letters mark row
        ' 1, row 2 and row 3 of the calculation.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own edge numbers: chiffre1g for its left edge, chiffre1d for its
        ' right edge and chiffre1h for its top edge. Each is paired in the calculseul rows with
        ' the facing edge of a neighbour.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 7
        ' Mode 1 walks every name triangleA_B, with A from 1 to 61 and B in 1, 3 and 5, looking
        ' for a placed tile whose right edge the released tile is touching. Each name is compared
        ' by string with every control in Panel1, so a name with no matching control is simply
        ' skipped.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                ' Only odd-numbered tiles (B = 1, 3, 5) can be the partner in a contact;
                ' even-numbered tiles take part only in the overlap refusal further down.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The released tile must also
                        ' be clear of the base: its Top must be less than socle1.Top minus a tile
                        ' height, so with socle1.Top at 500 and a height of 53 only a Top below
                        ' 447 qualifies.
                        If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle5_3" gives "coul5_3d". The d suffix names the placed tile's
                            ' right edge, couleur1 is set before couleur_triangle runs, and
                            ' couleur is tested afterwards.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' The snap window is 10 pixels each way: the tile counts as touching
                            ' when its Top is within 10 of ctrl.Top and its Left within 10 of
                            ' ctrl.Left + 30. A control at Left 200 therefore accepts a drop Left
                            ' from 220 to 240.
                            If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left + 30) <= 10 And triangle13_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' A right edge accepts colour 3 or 4. Across this handler a left
                                ' edge accepts 1 or 4 and a bottom edge 2 or 4, so colour 4
                                ' matches every side checked.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    ' chiffrage is called with chiffre holding the same edge name,
                                    ' and the value then found in chiffred is kept as the placed
                                    ' tile's operand for row 1.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the grid position beside the
                                    ' placed tile and is disabled, so it now counts as placed in
                                    ' the same way as its neighbours. The exact-position scans
                                    ' that follow depend on this snapped position.
                                    triangle13_4.Top = ctrl.Top
                                    triangle13_4.Left = ctrl.Left + 30
                                    triangle13_4.Enabled = False

                                    ' The scan does not stop here. A later control that also lies
                                    ' within the window would move the tile again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle13_1's
                                    ' position and the handler stops. No flag is set, the tile is
                                    ' still enabled because it was never disabled on this path,
                                    ' and no calculation window opens.
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Once snapped, the tile is checked for a second placed tile exactly 30 pixels to its
        ' right at the same Top. Equality can be exact here because the tile now sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The neighbour's left edge ("g") faces this tile's right edge, so
                                ' its number will be paired with chiffre1d in row 2.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' For example, a tile snapped at Left 230 and Top 100 needs the
                                ' neighbour at exactly Left 260 and Top 100.
                                If triangle13_4.Left + 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 marks that row 2 of the calculation has operands,
                                        ' and chiffre3g holds the neighbour's number for it.
                                        trd1 = 1
                                    Else

                                        ' A mismatch at this point must also re-enable the tile,
                                        ' because the tile was disabled when it snapped in the
                                        ' first scan.
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If
        ' Row 3 for mode 1 comes from a placed tile directly above, 53 pixels higher at the same
        ' Left. That tile's bottom edge ("b") faces this tile's top edge, chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"

                                couleur_triangle()

                                ' The match is exact, so a tile at Top 153 requires the neighbour
                                ' at Top 100 with the same Left.
                                If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then

                                    ' Bottom edges accept colour 2 or 4. On a match, chiffre4b and
                                    ' trh1 feed row 3.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"

                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' The drop is refused if a disabled even-numbered tile (B in 2, 4 or 6) already sits at
        ' exactly the same Top and Left. The name test excludes this tile itself, which is
        ' disabled after a snap and would otherwise always match.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then

                                ' The tile returns to triangle13_1's position enabled. Any flags
                                ' already set stay as they are, but Exit Sub skips both the window
                                ' and the counter.
                                triangle13_4.Enabled = True

                                triangle13_4.Top = triangle13_1.Top
                                triangle13_4.Left = triangle13_1.Left
                                triangle13_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Mode 1 succeeded, so a calculseul window opens. Row 1 pairs the placed tile's right
        ' number chiffre2d with this tile's left number chiffre1g, written in the form chosen by
        ' operation.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul()
            calcul.Show()
            ' operation 1 is addition, and the operands follow the order of the tiles: the left
            ' tile's number comes first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first so that the expected result is not
                ' negative. For example, chiffre2d 5 against chiffre1g 9 gives "9 - 5".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Int(2 * Rnd() + 1) is 1 when Rnd
                ' returns less than 0.5 and 2 otherwise, and Randomize reseeds from the system
                ' timer before each draw.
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
                ' Division also puts the larger number first, following the same rule as
                ' subtraction, so 4 and 9 give "9 : 4".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this tile's right number chiffre1d, using the same four operation rules.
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
            ' Row 3 pairs the number of the tile above, chiffre4b, with this tile's top number
            ' chiffre1h.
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
            ' A row with no neighbour shows "/" in both operands and in its result, and its result
            ' control is disabled.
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
            ' The total is marked "/" and disabled only when both extra rows are empty, which
            ' leaves row 1 alone.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operand labels of each used row get nombrechiffre
            ' followed by " x" (for example "10 x"). Rows shown as "/" keep their labels
            ' unchanged.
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
        ' Mode 2 runs only when mode 1 did not snap. It looks for the released tile just to the
        ' left of a placed tile, with its Left about 30 pixels less than that tile's Left.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The placed tile's left edge ("g") touches this tile's right
                                ' edge, so colour 1 or 4 is accepted and the number read goes into
                                ' chiffre2g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The 10-pixel window is the same as in mode 1 but centred on
                                ' ctrl.Left - 30, so a control at Left 200 accepts a drop Left
                                ' from 160 to 180.
                                If triangle13_4.Top - ctrl.Top <= 10 And triangle13_4.Top - ctrl.Top >= -10 And triangle13_4.Left - (ctrl.Left - 30) <= 10 And triangle13_4.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_4.Top = ctrl.Top
                                        triangle13_4.Left = ctrl.Left - 30
                                        triangle13_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode.
                                        gauche = 1
                                    Else

                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 for mode 2 looks for a second placed tile exactly 30 pixels further left. That
            ' tile's right edge ("d") faces this tile's left edge, chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Row 3 for mode 2 is the tile above, checked as in mode 1, and chiffre4b again holds
            ' that tile's bottom number.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-overlap refusal as in mode 1. It runs even when mode 2 found
            ' no contact, so a drop that exactly matches a placed even tile's coordinates is still
            ' sent back.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' In the mode 2 window, row 1 pairs chiffre2g with this tile's right number chiffre1d,
            ' row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            ' Operand order follows the same rules as in mode 1.
            If trg2 = 1 Then
                Dim calcul2 As calculseul

                calcul2 = New calculseul()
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
        ' Mode 3 runs only when neither side contact snapped. It looks for the tile below a placed
        ' tile, about 53 pixels under its Top and at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' The vertical window is centred on ctrl.Top + 53, so a control at
                                ' Top 100 accepts a drop Top from 143 to 163, with Left within 10
                                ' of ctrl.Left.
                                If triangle13_4.Top - ctrl.Top - 53 <= 10 And triangle13_4.Top - ctrl.Top - 53 >= -10 And triangle13_4.Left - ctrl.Left <= 10 And triangle13_4.Left - ctrl.Left >= -10 Then


                                    ' The placed tile's bottom edge ("b") touches this tile's top
                                    ' edge, so colour 2 or 4 is required, and the number read
                                    ' becomes chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the tile exactly 53 pixels under the
                                        ' placed tile at the same Left, which is the position the
                                        ' exact neighbour scans below rely on.
                                        triangle13_4.Top = ctrl.Top + 53
                                        triangle13_4.Left = ctrl.Left
                                        triangle13_4.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 2 for mode 3 is a placed tile exactly 30 pixels to the left. Its right edge
            ' ("d") faces this tile's left edge, and its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Row 3 for mode 3 is the neighbour 30 pixels to the right, not a tile above. Its left
            ' edge ("g") is paired with this tile's right number chiffre1d through chiffre4g and
            ' trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' For example, a tile at Left 200 needs this neighbour at
                                    ' exactly Left 230 with the same Top.
                                    If triangle13_4.Left + 30 = ctrl3.Left And triangle13_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap refusal runs once more after mode 3, whether or not mode 3 snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' In the mode 3 window, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As calculseul

                calcul3 = New calculseul()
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
        ' No mode snapped, so the tile returns to triangle13_1's position. It was never disabled
        ' on this path, so it can be moved again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle13_4.Top = triangle13_1.Top
            triangle13_4.Left = triangle13_1.Left
        End If

        ' Each release that snaps in any mode adds one to compteurtriangle, and compteur shows the
        ' new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
