' Handles the release of the draggable tile triangle58_6 on Panel1. The right button swaps it for
' triangle58_1; otherwise the code tries to snap it beside an already placed odd-numbered tile.
' Three placement attempts run in a fixed order: next to a tile on its left, next to a tile on its
' right, then under a tile above it. Each later attempt runs only when the earlier ones did not
' snap. Every touching edge has its colour code checked through couleur_triangle and its value
' read through chiffrage, and a failed check sends the tile back to triangle58_1's position. A
' successful drop opens a calculseul form whose rows are filled from the matched edge pairs and
' the shared operation setting, then the placement counter grows by one.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle58_6. Only button values 1 and 2 are
    ''' tested: 2 swaps tiles, and any other value falls through to the placement logic. Only value
    ''' 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle58_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_6.MouseUpEvent
        ' Right button: triangle58_1 is shown in front and this tile is hidden. The placement logic
        ' below does not run for this tile.
        If e.button = 2 Then
            triangle58_6.Visible = False
            triangle58_1.Visible = True
            ' BringToFront moves triangle58_1 to the top of Panel1's z-order, so it is drawn over
            ' any tile at the same spot.
            triangle58_1.BringToFront()
            Exit Sub
        End If

        ' The flags below are cleared on every release, so a match from an earlier drop cannot
        ' leak into this one.
        If e.button = 1 Then _mouseDown = False
        ' trgN records that attempt N snapped the tile; trdN and trhN record that rows 2 and 3 of
        ' the calculation form found a neighbour. Attempt 1 snaps to a tile on the left, attempt 2
        ' to a tile on the right, attempt 3 to a tile above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge values. chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, and chiffre1h with the b value of the tile above.
        ' Each row of the form combines one neighbour value with one of these.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 8

        ' Attempt 1 scans the odd-numbered names triangle1_1 to triangle61_5 (b = 1, 3, 5), which
        ' is 183 names, each compared against every control on Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt from a and b, and the matching control is found by walking
                ' Panel1.Controls rather than by direct lookup.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles act as anchors, and only while this tile
                        ' was dropped above socle1.Top minus one tile height. A drop lower than
                        ' that makes this whole attempt find nothing.
                        If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' triangle12_3 gives the key "coul12_3d". That is the anchor's d edge,
                            ' which this tile touches when it sits 30 px to the anchor's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call must refresh it
                            ' for the key held in couleur1.
                            couleur_triangle()
                            ' The drop must land within ±10 px of the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and tile dropped at
                            ' Left 135, Top 195 gives offsets 5 and -5, both in range, so the tile
                            ' moves to (130, 200).
                            If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left + 30) <= 10 And triangle58_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts codes 1 to 4. Any other code rejects the drop
                                ' at once and ends the handler, so attempts 2 and 3 are never
                                ' tried.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the edge named in chiffre, and its result is
                                    ' taken from chiffred. The key's suffix and the field read
                                    ' afterwards must agree.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and puts Left exactly 30 px
                                    ' further right. The exact comparisons in the next two scans
                                    ' depend on these coordinates.
                                    triangle58_6.Top = ctrl.Top
                                    triangle58_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same state the scans
                                    ' test on other tiles. The scan keeps going, so a later anchor
                                    ' still within ±10 px can move the tile again.
                                    triangle58_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Moving the tile onto triangle58_1's position is how every
                                    ' rejection in this handler undoes a drop.
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row 2 of attempt 1 needs a placed tile exactly 30 px to the right on the same Top. Exact
        ' equality works because the snap set the position from the anchor's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g: the edge of the right-hand neighbour that
                                ' faces this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle58_6.Left + 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                    ' A g edge accepts only codes 2 and 4. Any other code undoes
                                    ' the snap, and Enabled must go back to True because the snap
                                    ' disabled the tile.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This is the row 2 operand, later paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Row 3 of attempt 1 needs a placed tile exactly 53 px higher at the same Left, read
        ' through its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                    ' A b edge accepts only codes 3 and 4; other codes undo the
                                    ' snap as above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' This is the row 3 operand, later paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' Overlap guard: if a placed even-numbered tile (b = 2, 4, 6) sits at exactly this tile's
        ' position, the drop is undone. The guard runs even when attempt 1 did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself. Once snapped, it
                            ' is disabled at this very position and would otherwise always be
                            ' rejected.
                            If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                triangle58_6.Enabled = True
                                triangle58_6.Top = triangle58_1.Top
                                triangle58_6.Left = triangle58_1.Left
                                triangle58_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next

            Next

        Next

        ' Attempt 1 result: a new calculseul form is shown, with one row per matched edge pair. If
        ' operation is not 1 to 4, no operands or signs are written for any row.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' Addition shows the neighbour value first. Subtraction and division put the larger
            ' value first, so chiffre2d = 7 against chiffre1g = 1 gives "7 - 1". Equal values take
            ' the Else branch, which reads the same.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal chance. This only decides the order of the two factors.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 uses the same operator rules with the right neighbour's g value and this
            ' tile's chiffre1d.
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

            ' Row 3 pairs the upper tile's b value with chiffre1h under the same operator rules.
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

            ' A row with no neighbour shows "/" in every cell and has its answer box disabled, so
            ' only rows with a real pair can be answered.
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
            ' The total box is disabled only when row 1 is the only filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the labels of each filled row (m1/m2 for row 1, m3/m4 for
            ' row 2, m5/m6 for row 3) get nombrechiffre followed by " x". Labels of empty rows are
            ' left untouched.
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

        ' ********************************************************** trg1 = 0, trd1 = 0, trh1 = 0 ********************************************************************************************************************

        If trg1 = 0 Then

            ' Attempt 2 runs only when attempt 1 did not snap. It looks for the tile 30 px left of
            ' a placed odd tile, where it meets that tile's g edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 px left of the anchor. With the anchor
                                ' at Left 100, the drop must land with Left from 60 to 80, and the
                                ' tile snaps to 70.
                                If triangle58_6.Top - ctrl.Top <= 10 And triangle58_6.Top - ctrl.Top >= -10 And triangle58_6.Left - (ctrl.Left - 30) <= 10 And triangle58_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 2 and 4 are accepted on this g edge. Other codes
                                    ' undo the drop and end the handler, so attempt 3 is never
                                    ' tried.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_6.Top = ctrl.Top
                                        triangle58_6.Left = ctrl.Left - 30
                                        triangle58_6.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche, and this handler never
                                        ' clears it.
                                        gauche = 1

                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row 2 of attempt 2 needs a placed tile exactly 30 px to the left, read through its d
            ' edge, which accepts codes 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is also written by attempt 3 in the same
                                            ' way; only the attempt that ran supplies the value
                                            ' shown.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Row 3 mirrors attempt 1: a tile exactly 53 px above, read through its b edge into
            ' chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap guard runs again, because attempt 2 may have moved the tile onto an
            ' occupied spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form is filled as in attempt 1, but row 1 pairs the right neighbour's g value
            ' with chiffre1d. Row 2 pairs the left neighbour's d value with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the larger value first, so the shown difference is never
                    ' negative.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same coin toss as before, choosing only the order of the
                    ' factors.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division also puts the larger value first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' Row 2 of attempt 2 follows the same operator rules with chiffre3d and chiffre1g.
                If trd2 = 1 Then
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

                ' Row 3 of attempt 2 pairs the upper tile's chiffre4b with chiffre1h.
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

                ' Rows without a neighbour are blanked with "/" and their answer boxes disabled,
                ' as in attempt 1.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiple prefix applies only to filled rows, as in attempt 1.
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

        '------------------------------------------------------------------------------------------------ trg1 = 0, trd1 = 0, trh1 = 0

        If trg1 = 0 And trg2 = 0 Then

            ' Attempt 3 runs only when neither earlier attempt snapped. It looks for the tile just
            ' under a placed odd tile, where it meets that tile's b edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 px below the anchor at the same Left.
                                ' With the anchor at Top 200, a drop with Top from 243 to 263 is
                                ' accepted and snaps to 253.
                                If triangle58_6.Top - ctrl.Top - 53 <= 10 And triangle58_6.Top - ctrl.Top - 53 >= -10 And (triangle58_6.Left - ctrl.Left <= 10 And triangle58_6.Left - ctrl.Left >= -10) Then
                                    ' A b edge accepts only codes 3 and 4. Other codes undo the
                                    ' drop and end the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle58_6.Top = ctrl.Top + 53
                                        triangle58_6.Left = ctrl.Left
                                        triangle58_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row 2 of attempt 3 needs a left neighbour exactly 30 px away, read through its d
            ' edge with codes 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' Row 3 of attempt 3 needs a right neighbour exactly 30 px away, read through its g
            ' edge. Only codes 2 and 4 are accepted, and the value goes into chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle58_6.Left + 30 = ctrl3.Left And triangle58_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap guard runs a third time for the position chosen by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next

            ' Row 1 pairs the upper tile's b value with chiffre1h. Row 2 pairs the left
            ' neighbour's d value with chiffre1g, and row 3 pairs the right neighbour's g value
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin toss picks which factor is shown first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

                ' Row 2 follows the same operator rules with chiffre3d and chiffre1g.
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

                ' Row 3 follows the same operator rules with chiffre4g and chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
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

                ' Unmatched rows are blanked with "/" and their answer boxes disabled.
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
                ' The total is disabled when neither extra row found a neighbour.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The multiple prefix applies only to filled rows.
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

        ' If no attempt snapped, including drops below the socle1 limit, the tile returns to
        ' triangle58_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle58_6.Top = triangle58_1.Top
            triangle58_6.Left = triangle58_1.Left

        End If

        ' The counter shown in compteur rises once per successful drop, whichever attempt snapped.
        ' Rejected drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
