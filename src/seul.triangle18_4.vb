' Handles the mouse release on the tile control triangle18_4 inside Panel1. A right-button release
' swaps it for triangle18_5; any other release tries to snap it beside an already placed
' (disabled) odd-numbered tile whose facing side passes the couleur_triangle test, then checks its
' other two sides against exactly adjacent placed tiles. Three anchorings are tried in turn (right
' of a tile, left of a tile, below a tile), and each later one runs only when the earlier ones
' anchored nothing. A bad neighbour or an overlap with another placed even-numbered tile sends the
' tile back to triangle18_1's spot and ends the handler. A successful drop opens a new calculseul
' form with one arithmetic row per matched side, driven by the shared operation, chiffremultiple
' and nombrechiffre fields, and raises the shared placement counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Every exit path leaves triangle18_4 in one of two states. It is either snapped and disabled,
    ''' with a calculseul form open and the counter raised, or it is moved back to triangle18_1's
    ''' position. The Exit Sub statements inside the searches stop all later steps, including the
    ''' counter update at the end.
    ''' </summary>
    Private Sub triangle18_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_4.MouseUpEvent
        ' Button 2 is the right button. It swaps the visible tile to triangle18_5. The placement
        ' checks below do not run after it.
        If e.button = 2 Then
            triangle18_4.Visible = False
            triangle18_5.Visible = True
            ' BringToFront raises triangle18_5 above overlapping controls in Panel1's z-order, so
            ' the swapped tile is not hidden.
            triangle18_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' every placement check below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release, so matches from an earlier drop cannot leak
        ' into this one. Each trg flag records whether one anchoring phase succeeded. The trd and
        ' trh flags record whether that phase's second and third sides matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own side values. chiffre1g is always paired with the "d" value of
        ' the tile on its left, and chiffre1d with the "g" value of the tile on its right.
        ' chiffre1h is paired with the "b" value of the tile directly above.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 9

        ''GAUCHE
        For a = 1 To 61 Step 1
            ' Only odd suffixes (1, 3, 5) are tried as anchors here. That makes 61 × 3 = 183
            ' names, and each name is compared against every control in Panel1.
            For b = 1 To 5 Step 2
                ' Building the name and matching it by string finds the placed tile without
                ' holding direct references to the numbered controls.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the marker this handler puts on a snapped tile, so
                        ' only tiles already fixed on the board can act as anchors. The height
                        ' test requires the drop to sit at least one tile height above socle1's
                        ' top; lower drops never anchor.
                        If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix. For
                            ' example, "triangle5_3" gives "5_3", so couleur1 becomes "coul5_3d",
                            ' the key of that tile's "d" side, which is the side facing this tile
                            ' when it sits to the right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 holding that key, and the
                            ' shared couleur field is tested straight after.
                            couleur_triangle()
                            ' This allows a ±10 pixel tolerance around the spot 30 pixels right of
                            ' the anchor. Example: anchor at Left 200, Top 100, and tile dropped
                            ' at Left 235, Top 95. Then 235 − 230 = 5 and 95 − 100 = −5, both in
                            ' range, so the tile qualifies.
                            If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left + 30) <= 10 And triangle18_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A "d" side is accepted when couleur is 3 or 4. Any other value
                                ' rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre holding the same "d" key,
                                    ' and its chiffred result is kept in chiffre2d for the first
                                    ' operation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped to the exact offset so that the
                                    ' neighbour tests below, which use exact equality on +30 and
                                    ' −53 offsets, line up with it.
                                    triangle18_4.Top = ctrl.Top
                                    triangle18_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed for later drops of
                                    ' other tiles. It also explains why the neighbour checks below
                                    ' restore Enabled on failure.
                                    triangle18_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The anchor side does not match, so the tile returns to
                                    ' triangle18_1's position and nothing further runs: no form
                                    ' and no count.
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'DROITE
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed (disabled) tiles count as neighbours. An enabled tile
                            ' lying at the same spot is ignored.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because both tiles were snapped. The
                                ' neighbour's Left must be exactly 30 more, with the same Top.
                                If triangle18_4.Left + 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                    ' A "g" side is accepted when couleur is 2 or 4. For any other
                                    ' value, the whole placement is undone, anchor included.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second operation row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        ' Enabled is restored because the anchoring step disabled
                                        ' the tile, and a returned tile must not stay marked as
                                        ' placed.
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'HAUT
        If trg1 = 1 Then
            ' The tile directly above is found at exactly 53 pixels higher Top and the same Left.
            ' It is tested on its "b" side.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                    ' A "b" side is accepted when couleur is 1 or 4. On a match,
                                    ' its chiffrage value (chiffreb) is stored in chiffre4b for
                                    ' the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ''ENLEVE DU PLATEAU
        For h = 1 To 61 Step 1
            ' Only even suffixes (2, 4, 6) are checked here. The name test excludes the tile
            ' itself, because "triangle18_4" is among the generated names.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Another placed even-numbered tile at exactly the same position means
                            ' overlap. The drop is undone before any form opens, so an overlapping
                            ' placement is never counted.
                            If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_4" Then
                                triangle18_4.Enabled = True
                                triangle18_4.Top = triangle18_1.Top
                                triangle18_4.Left = triangle18_1.Left
                                triangle18_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The calculation form is reached only when phase one anchored and no neighbour or overlap
        ' check exited early.
        If trg1 = 1 Then
            ' Every successful drop creates and shows a separate calculseul instance. Nothing here
            ' closes an earlier one.
            Dim operer1 As New calculseul
            operer1.Show()
            ' Timer2 is enabled and valide.Text is set to "1" whenever a form is opened by this
            ' handler.
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Row one
            ' always pairs the anchor's value with this tile's facing side.
            If operation = 1 Then
                operer1.chiffre1.Text = chiffre2d
                operer1.chiffre2.Text = chiffre1g
                operer1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is put first, so the result cannot be negative.
                ' Example: chiffre2d 4 against chiffre1g 9 gives "9 - 4".
                If chiffre2d > chiffre1g Then
                    operer1.chiffre1.Text = chiffre2d
                    operer1.chiffre2.Text = chiffre1g
                Else
                    operer1.chiffre1.Text = chiffre1g
                    operer1.chiffre2.Text = chiffre2d
                End If
                operer1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int yields 1 or
                ' 2 with about equal odds. For example, Rnd 0.7 gives 2.4, which becomes 2 and
                ' puts this tile's value first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    operer1.chiffre1.Text = chiffre2d
                    operer1.chiffre2.Text = chiffre1g
                Else
                    operer1.chiffre1.Text = chiffre1g
                    operer1.chiffre2.Text = chiffre2d
                End If
                operer1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, with the larger value as the
                ' first operand.
                If chiffre2d > chiffre1g Then
                    operer1.chiffre1.Text = chiffre2d
                    operer1.chiffre2.Text = chiffre1g
                Else
                    operer1.chiffre1.Text = chiffre1g
                    operer1.chiffre2.Text = chiffre2d
                End If
                operer1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour matched. Otherwise the "/"
            ' placeholders further down take its place.
            If trd1 = 1 Then
                If operation = 1 Then
                    operer1.chiffre3.Text = chiffre3g
                    operer1.chiffre4.Text = chiffre1d
                    operer1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        operer1.chiffre3.Text = chiffre3g
                        operer1.chiffre4.Text = chiffre1d
                    Else
                        operer1.chiffre3.Text = chiffre1d
                        operer1.chiffre4.Text = chiffre3g
                    End If
                    operer1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operer1.chiffre3.Text = chiffre3g
                        operer1.chiffre4.Text = chiffre1d
                    Else
                        operer1.chiffre3.Text = chiffre1d
                        operer1.chiffre4.Text = chiffre3g
                    End If
                    operer1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        operer1.chiffre3.Text = chiffre3g
                        operer1.chiffre4.Text = chiffre1d
                    Else
                        operer1.chiffre3.Text = chiffre1d
                        operer1.chiffre4.Text = chiffre3g
                    End If
                    operer1.signe2.Text = ":"
                End If
            End If

            ' The third row uses the value of the tile above (chiffre4b) against chiffre1h, with
            ' the same operand ordering rules as the first row.
            If trh1 = 1 Then
                If operation = 1 Then
                    operer1.chiffre5.Text = chiffre4b
                    operer1.chiffre6.Text = chiffre1h
                    operer1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        operer1.chiffre5.Text = chiffre4b
                        operer1.chiffre6.Text = chiffre1h
                    Else
                        operer1.chiffre5.Text = chiffre1h
                        operer1.chiffre6.Text = chiffre4b
                    End If
                    operer1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operer1.chiffre5.Text = chiffre4b
                        operer1.chiffre6.Text = chiffre1h
                    Else
                        operer1.chiffre5.Text = chiffre1h
                        operer1.chiffre6.Text = chiffre4b
                    End If
                    operer1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        operer1.chiffre5.Text = chiffre4b
                        operer1.chiffre6.Text = chiffre1h
                    Else
                        operer1.chiffre5.Text = chiffre1h
                        operer1.chiffre6.Text = chiffre4b
                    End If
                    operer1.signe3.Text = ":"
                End If
            End If

            ' Unmatched rows show "/" and their result boxes are disabled, so only the matched
            ' rows can be answered on the form.
            If trd1 = 0 Then
                operer1.chiffre3.Text = "/"
                operer1.chiffre4.Text = "/"
                operer1.resultat2.Text = "/"
                operer1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                operer1.chiffre5.Text = "/"
                operer1.chiffre6.Text = "/"
                operer1.resultat3.Text = "/"
                operer1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first row is the sole operation. With two or
            ' more rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                operer1.total.Text = "/"
                operer1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row gets the
            ' nombrechiffre prefix. m1 and m2 are always set, and m3 to m6 only for matched rows.
            If chiffremultiple = 1 Then
                operer1.m1.Text = nombrechiffre & " x"
                operer1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    operer1.m3.Text = nombrechiffre & " x"
                    operer1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    operer1.m5.Text = nombrechiffre & " x"
                    operer1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'DROITE
        If trg1 = 0 Then
            ' Phase two runs only when phase one anchored nothing. It places the tile 30 pixels to
            ' the left of a placed odd tile, with the same height limit and ±10 tolerance.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, tile dropped at Left 165. The
                                ' offset is 165 − 170 = −5, which is in range, so the tile snaps
                                ' to Left 170.
                                If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left - 30) <= 10 And triangle18_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor is on the right, so its "g" side faces this
                                    ' tile and is accepted when couleur is 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row one, because
                                        ' this tile's right side touches the anchor.
                                        chiffre2g = chiffreg
                                        triangle18_4.Top = ctrl.Top
                                        triangle18_4.Left = ctrl.Left - 30
                                        triangle18_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this phase, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Phase two checks its remaining neighbour on the left: exactly 30 pixels less Left,
            ' same Top, tested on its "d" side.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        ' A "d" side is accepted when couleur is 3 or 4. The value
                                        ' goes to chiffre3d for the second row, paired with
                                        ' chiffre1g.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile above is checked exactly as in phase one, feeding chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated at the phase-two position, before any form is opened.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                Dim operer2 As New calculseul
                operer2.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                ' Row one of the phase-two form pairs the anchor's chiffre2g with chiffre1d.
                If operation = 1 Then
                    operer2.chiffre1.Text = chiffre2g
                    operer2.chiffre2.Text = chiffre1d
                    operer2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        operer2.chiffre1.Text = chiffre2g
                        operer2.chiffre2.Text = chiffre1d
                    Else
                        operer2.chiffre1.Text = chiffre1d
                        operer2.chiffre2.Text = chiffre2g
                    End If
                    operer2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operer2.chiffre1.Text = chiffre2g
                        operer2.chiffre2.Text = chiffre1d
                    Else
                        operer2.chiffre1.Text = chiffre1d
                        operer2.chiffre2.Text = chiffre2g
                    End If
                    operer2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        operer2.chiffre1.Text = chiffre2g
                        operer2.chiffre2.Text = chiffre1d
                    Else
                        operer2.chiffre1.Text = chiffre1d
                        operer2.chiffre2.Text = chiffre2g
                    End If
                    operer2.signe1.Text = ":"
                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g, using the same
                ' per-operation ordering.
                If trd2 = 1 Then
                    If operation = 1 Then
                        operer2.chiffre3.Text = chiffre3d
                        operer2.chiffre4.Text = chiffre1g
                        operer2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operer2.chiffre3.Text = chiffre3d
                            operer2.chiffre4.Text = chiffre1g
                        Else
                            operer2.chiffre3.Text = chiffre1g
                            operer2.chiffre4.Text = chiffre3d
                        End If
                        operer2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operer2.chiffre3.Text = chiffre3d
                            operer2.chiffre4.Text = chiffre1g
                        Else
                            operer2.chiffre3.Text = chiffre1g
                            operer2.chiffre4.Text = chiffre3d
                        End If
                        operer2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operer2.chiffre3.Text = chiffre3d
                            operer2.chiffre4.Text = chiffre1g
                        Else
                            operer2.chiffre3.Text = chiffre1g
                            operer2.chiffre4.Text = chiffre3d
                        End If
                        operer2.signe2.Text = ":"
                    End If
                End If

                ' Row three is built the same way as in phase one, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        operer2.chiffre5.Text = chiffre4b
                        operer2.chiffre6.Text = chiffre1h
                        operer2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            operer2.chiffre5.Text = chiffre4b
                            operer2.chiffre6.Text = chiffre1h
                        Else
                            operer2.chiffre5.Text = chiffre1h
                            operer2.chiffre6.Text = chiffre4b
                        End If
                        operer2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operer2.chiffre5.Text = chiffre4b
                            operer2.chiffre6.Text = chiffre1h
                        Else
                            operer2.chiffre5.Text = chiffre1h
                            operer2.chiffre6.Text = chiffre4b
                        End If
                        operer2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            operer2.chiffre5.Text = chiffre4b
                            operer2.chiffre6.Text = chiffre1h
                        Else
                            operer2.chiffre5.Text = chiffre1h
                            operer2.chiffre6.Text = chiffre4b
                        End If
                        operer2.signe3.Text = ":"
                    End If
                End If

                ' The placeholders and disabled boxes follow the phase-two flags, using the same
                ' rules as phase one.
                If trd2 = 0 Then
                    operer2.chiffre3.Text = "/"
                    operer2.chiffre4.Text = "/"
                    operer2.resultat2.Text = "/"
                    operer2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    operer2.chiffre5.Text = "/"
                    operer2.chiffre6.Text = "/"
                    operer2.resultat3.Text = "/"
                    operer2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    operer2.total.Text = "/"
                    operer2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    operer2.m1.Text = nombrechiffre & " x"
                    operer2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        operer2.m3.Text = nombrechiffre & " x"
                        operer2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        operer2.m5.Text = nombrechiffre & " x"
                        operer2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Phase three runs only when neither earlier phase anchored. It places the tile directly
        ' below a placed odd tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both offsets allow ±10 around the spot 53 pixels under the
                                ' anchor. Example: anchor at Top 100, Left 200, tile dropped at
                                ' Top 150, Left 205. Then 150 − 100 − 53 = −3 and 205 − 200 = 5,
                                ' so the tile snaps to Top 153, Left 200.
                                If (triangle18_4.Top - ctrl.Top - 53 <= 10 And triangle18_4.Top - ctrl.Top - 53 >= -10) And (triangle18_4.Left - ctrl.Left <= 10 And triangle18_4.Left - ctrl.Left >= -10) Then
                                    ' The anchor is above, so its "b" side is tested and accepted
                                    ' when couleur is 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row one.
                                        chiffre2b = chiffreb
                                        triangle18_4.Top = ctrl.Top + 53
                                        triangle18_4.Left = ctrl.Left
                                        triangle18_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' The tile returns to triangle18_1's position with no form
                                        ' and no count.
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Phase three checks the left neighbour on its "d" side (couleur 3 or 4), storing
            ' chiffre3d and trd3 for row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour is checked on its "g" side (couleur 2 or 4). Its value chiffre4g
            ' is flagged by trh3 and fills row three. No tile above is checked in this phase,
            ' because the anchor occupies that spot.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_4.Left + 30 = ctrl3.Left And triangle18_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the phase-three position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                Dim operer3 As New calculseul
                operer3.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                ' Row one of the phase-three form pairs chiffre2b with chiffre1h.
                If operation = 1 Then
                    operer3.chiffre1.Text = chiffre2b
                    operer3.chiffre2.Text = chiffre1h
                    operer3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        operer3.chiffre1.Text = chiffre2b
                        operer3.chiffre2.Text = chiffre1h
                    Else
                        operer3.chiffre1.Text = chiffre1h
                        operer3.chiffre2.Text = chiffre2b
                    End If
                    operer3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        operer3.chiffre1.Text = chiffre2b
                        operer3.chiffre2.Text = chiffre1h
                    Else
                        operer3.chiffre1.Text = chiffre1h
                        operer3.chiffre2.Text = chiffre2b
                    End If
                    operer3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        operer3.chiffre1.Text = chiffre2b
                        operer3.chiffre2.Text = chiffre1h
                    Else
                        operer3.chiffre1.Text = chiffre1h
                        operer3.chiffre2.Text = chiffre2b
                    End If
                    operer3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        operer3.chiffre3.Text = chiffre3d
                        operer3.chiffre4.Text = chiffre1g
                        operer3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operer3.chiffre3.Text = chiffre3d
                            operer3.chiffre4.Text = chiffre1g
                        Else
                            operer3.chiffre3.Text = chiffre1g
                            operer3.chiffre4.Text = chiffre3d
                        End If
                        operer3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operer3.chiffre3.Text = chiffre3d
                            operer3.chiffre4.Text = chiffre1g
                        Else
                            operer3.chiffre3.Text = chiffre1g
                            operer3.chiffre4.Text = chiffre3d
                        End If
                        operer3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operer3.chiffre3.Text = chiffre3d
                            operer3.chiffre4.Text = chiffre1g
                        Else
                            operer3.chiffre3.Text = chiffre1g
                            operer3.chiffre4.Text = chiffre3d
                        End If
                        operer3.signe2.Text = ":"
                    End If
                End If

                ' Row three here pairs the right neighbour's chiffre4g with chiffre1d, not a tile
                ' above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        operer3.chiffre5.Text = chiffre4g
                        operer3.chiffre6.Text = chiffre1d
                        operer3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            operer3.chiffre5.Text = chiffre4g
                            operer3.chiffre6.Text = chiffre1d
                        Else
                            operer3.chiffre5.Text = chiffre1d
                            operer3.chiffre6.Text = chiffre4g
                        End If
                        operer3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            operer3.chiffre5.Text = chiffre4g
                            operer3.chiffre6.Text = chiffre1d
                        Else
                            operer3.chiffre5.Text = chiffre1d
                            operer3.chiffre6.Text = chiffre4g
                        End If
                        operer3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            operer3.chiffre5.Text = chiffre4g
                            operer3.chiffre6.Text = chiffre1d
                        Else
                            operer3.chiffre5.Text = chiffre1d
                            operer3.chiffre6.Text = chiffre4g
                        End If
                        operer3.signe3.Text = ":"
                    End If
                End If

                ' The placeholders follow the phase-three flags.
                If trd3 = 0 Then
                    operer3.chiffre3.Text = "/"
                    operer3.chiffre4.Text = "/"
                    operer3.resultat2.Text = "/"
                    operer3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    operer3.chiffre5.Text = "/"
                    operer3.chiffre6.Text = "/"
                    operer3.resultat3.Text = "/"
                    operer3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    operer3.total.Text = "/"
                    operer3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    operer3.m1.Text = nombrechiffre & " x"
                    operer3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        operer3.m3.Text = nombrechiffre & " x"
                        operer3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        operer3.m5.Text = nombrechiffre & " x"
                        operer3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No phase anchored. This happens when the drop was too low, away from any placed odd
        ' tile, or outside every ±10 window, and the tile returns to triangle18_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_4.Top = triangle18_1.Top
            triangle18_4.Left = triangle18_1.Left
        End If

        ' This point is reached only without an early Exit Sub, so rejected or overlapping drops
        ' never raise the counter. At most one trg flag can be 1 per release, so the counter rises
        ' by exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
