' Handles the mouse release on the triangle14_3 tile: a right click swaps it for triangle14_4, and
' any other release tries to snap it next to a tile already placed in Panel1. Placement is tried
' in a fixed order: to the right of an anchor tile, then to its left, then directly above it. Each
' attempt checks the colour code of the touching edge through couleur_triangle, reads that edge's
' number through chiffrage, then looks for placed neighbours beside and below the tile. A colour
' mismatch or an exact overlap sends the tile back to triangle14_2's position and ends the
' handler. A successful snap fills a new calculseul form with one to three number pairs and an
' operator chosen by the shared operation field, then raises the tile counter. Many class-level
' fields (the tr flags, the chiffre values, couleur, couleur1 and chiffre) are shared with those
' helpers, so the order of assignments and calls matters.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The snap geometry is fixed. A side neighbour sits exactly 30 px away horizontally at the
    ''' same Top, and a vertical neighbour sits exactly 53 px away at the same Left. Only the anchor
    ''' match allows a ±10 px tolerance. The later neighbour checks need exact equality, which is
    ''' why the tile is first moved onto the anchor's grid position.
    ''' </summary>
    Private Sub triangle14_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_3.MouseUpEvent
        ' Right click swaps this tile for triangle14_4 and brings that one to the front. The
        ' placement checks below do not run afterwards.
        If e.button = vbRightButton Then
            triangle14_3.Visible = False

            triangle14_4.Visible = True

            triangle14_4.BringToFront()
            Exit Sub
        ElseIf e.button = vbLeftButton Then
            ' A left release clears _mouseDown to end the drag. A middle-button release falls
            ' through to the placement checks with the flag left unchanged.
            _mouseDown = False
        End If

        ' These flags are class fields that keep their values from earlier drops, so they are
        ' cleared on every release; a stale 1 would open a form or count a tile that was not
        ' placed this time. The digit picks the case (1 = right of anchor, 2 = left of anchor, 3 =
        ' above anchor). The letter marks the anchor (g), a side neighbour (d) or a neighbour
        ' below (h).
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this tile contributes on its left (g), right (d) and bottom (b)
        ' edges. Each one is paired in the calculation form with the number read from the
        ' neighbour edge that touches it.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 6

        'chevauchement droit en bas ou verticale 
        For a = 1 To 61
            ' b runs 2, 4, 6, so only even-suffixed tiles can be anchors, and this tile (suffix 3)
            ' never compares against itself here. Each name lookup walks all of Panel1.Controls,
            ' so one scan makes 61 × 3 = 183 full passes.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count, since a snapped tile has Enabled set to False.
                        ' The tile must also have a Top above socle1.Top minus one tile height, so
                        ' tiles at or below that level are never anchors for this case.
                        If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle14_2 gives couleur1 = "coul14_2d". The
                            ' trailing letter selects the anchor's right edge, the one that
                            ' touches this tile when it sits to the anchor's right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the code relies on
                            ' couleur_triangle having set it for the key in couleur1. The call
                            ' comes before the distance test, so it runs for every placed
                            ' candidate, near or not.
                            couleur_triangle()
                            ' The tile must be within ±10 px of the anchor's Top and within ±10 px
                            ' of a spot 30 px right of the anchor's Left. Example: an anchor at
                            ' Left 200, Top 100 and a tile dropped at Left 236, Top 93 give 236 −
                            ' 230 = 6 and 93 − 100 = −7. Both are inside, so the tile snaps to
                            ' Left 230, Top 100.
                            If (((triangle14_3.Top - ctrl.Top <= 10) And (triangle14_3.Top - ctrl.Top >= -10)) And ((triangle14_3.Left - (ctrl.Left + 30) <= 10) And (triangle14_3.Left - (ctrl.Left + 30) >= -10))) Then
                                ' A right edge accepts codes 2 and 4. Later checks accept 1 or 4
                                ' on a left edge and 3 or 4 on a top edge, so code 4 is accepted
                                ' on every side.
                                If (couleur = 2) Or (couleur = 4) Then
                                    ' chiffrage uses the same shared key pattern, and chiffred is
                                    ' read straight after it. The value is copied at once because
                                    ' the neighbour checks call chiffrage again.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle14_3.Top = ctrl.Top
                                    triangle14_3.Left = ctrl.Left + 30
                                    ' A snapped tile is disabled, the same mark these scans use to
                                    ' recognise placed tiles, so later scans treat this tile as
                                    ' placed.
                                    triangle14_3.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A close anchor with an unsuitable edge colour rejects the
                                    ' drop: the tile returns to triangle14_2's position and
                                    ' nothing is counted. Enabled is left alone here, while the
                                    ' later rejections re-enable the tile because they follow a
                                    ' snap.
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once the tile sits as the anchor's right-hand partner, this looks for a placed tile
        ' exactly 30 px further right on the same row. Exact equality works because the snap
        ' aligned the tile with the anchor.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" key reads that neighbour's left edge, the one that meets
                                ' this tile's right edge (chiffre1d).
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle14_3.Left + 30 = ctrl2.Left) And (triangle14_3.Top = ctrl2.Top) Then
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 only decides whether row 2 of the form gets filled;
                                        ' it does not move the tile.
                                        trd1 = 1

                                    Else
                                        ' The snap has already happened, so this rejection
                                        ' re-enables the tile before sending it back. trg1 is
                                        ' still 1, but leaving the handler here means no form
                                        ' opens and the counter does not change.
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The same search runs downward: a placed tile exactly 53 px below at the same Left, read
        ' through its top edge ("h", colour 3 or 4) and later paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle14_3.Top + 53 = ctrl3.Top) And (triangle14_3.Left = ctrl3.Left) Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        triangle14_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check covers odd-suffixed tiles (1, 3, 5). It runs whether or not a snap
        ' happened and needs exact coordinates, so it catches a tile that was snapped or dropped
        ' exactly onto a placed odd tile. triangle14_3 itself falls in this range, hence the name
        ' exclusion.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' An exact Top and Left match with a placed odd tile means both tiles
                            ' would occupy the same slot.
                            If (triangle14_3.Top = ctrl4.Top) And (triangle14_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle14_3") Then
                                triangle14_3.Enabled = True
                                triangle14_3.Top = triangle14_2.Top
                                triangle14_3.Left = triangle14_2.Left
                                triangle14_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul form opens only when this case placed the tile. Row 1 holds the anchor
        ' pair; rows 2 and 3 are filled only when the side and lower neighbours were found.
        If trg1 = 1 Then
            ' Each successful drop creates a new form instance, held only in this local variable.
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation selects the arithmetic and its sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other
            ' value leaves the row's operands and sign as they were.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is not negative:
                ' chiffre2d = 4 and chiffre1g = 9 show as 9 − 4. Equal values take the Else branch
                ' and show chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Operand order is random for multiplication. Rnd returns a value in [0, 1), so 2
                ' × Rnd + 1 lies in [1, 3), and Int gives 1 or 2 with equal chance. Randomize
                ' reseeds from the system timer on each call.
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
                ' Division also puts the larger number first, so 3 and 9 show as 9 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left-edge number with this tile's right edge,
            ' using the same operator rules as row 1.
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

            ' Row 3 pairs the lower neighbour's top-edge number with this tile's bottom edge.
            If trh1 = 1 Then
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

            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' real rows can be answered. When both neighbours are missing, the total box is
            ' blanked and disabled as well.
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
            If (trd1 = 0) And (trh1 = 0) Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand label gets a nombrechiffre & " x"
            ' prefix. Labels of blanked rows are left untouched.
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

        ' The second case is tried only when the first did not snap: the tile becomes the
        ' left-hand partner of an anchor, 30 px to its left. The edge roles swap, so the anchor's
        ' left edge ("g", colour 1 or 4) meets this tile's right edge, chiffre1d.
        If trg1 = 0 Then
            'triangle gauche
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px window applies, now around a spot 30 px left of
                                ' the anchor. Example: an anchor at Left 200 and a tile at Left
                                ' 165 give 165 − 170 = −5, which is inside, so the tile snaps to
                                ' Left 170.
                                If (((triangle14_3.Top - ctrl.Top <= 10) And (triangle14_3.Top - ctrl.Top >= -10)) And ((triangle14_3.Left - (ctrl.Left - 30) <= 10) And (triangle14_3.Left - (ctrl.Left - 30) >= -10))) Then
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_3.Top = ctrl.Top
                                        triangle14_3.Left = ctrl.Left - 30
                                        triangle14_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The next neighbour is sought further left, at exactly this tile's Left − 30. It is
            ' read through its right edge ("d", colour 2 or 4) and paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle14_3.Left - 30 = ctrl2.Left) And (triangle14_3.Top = ctrl2.Top) Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in the first case and writes the same
            ' chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle14_3.Top + 53 = ctrl3.Top) And (triangle14_3.Left = ctrl3.Left) Then
                                        If (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated, so a snap in this case is also undone when it lands
            ' exactly on a placed odd-suffixed tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle14_3.Top = ctrl4.Top) And (triangle14_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle14_3") Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second form's rows are: the anchor's left edge with chiffre1d, the far-left
            ' neighbour's right edge with chiffre1g, and the lower neighbour with chiffre1b.
            ' Operator handling matches the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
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
                If (trd2 = 0) And (trh2 = 0) Then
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

        ' The third case is tried only when neither side placement snapped: the tile goes directly
        ' above an anchor, 53 px higher at the same Left. Its bottom edge, chiffre1b, meets the
        ' anchor's top edge ("h", colour 3 or 4).
        If (trg1 = 0) And (trg2 = 0) Then
            'triangle haut
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top − ctrl.Top + 53 measures how far the tile is from the spot
                                ' 53 px above the anchor. Example: an anchor at Top 300 and a tile
                                ' at Top 251 give 251 − 300 + 53 = 4, which is inside the window,
                                ' so the tile snaps to Top 247.
                                If ((triangle14_3.Top - ctrl.Top + 53 <= 10) And (triangle14_3.Top - ctrl.Top + 53 >= -10) And (triangle14_3.Left - ctrl.Left <= 10) And (triangle14_3.Left - ctrl.Left >= -10)) Then
                                    If (couleur = 3) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h holds the anchor's top-edge number, which
                                        ' fills row 1 of the third form.
                                        chiffre2h = chiffreh
                                        triangle14_3.Top = ctrl.Top - 53
                                        triangle14_3.Left = ctrl.Left
                                        triangle14_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_3.Top = triangle14_2.Top
                                        triangle14_3.Left = triangle14_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours of the raised tile are checked next. A tile exactly 30 px to its
            ' left is read through its right edge into chiffre3d, and the following block reads a
            ' tile 30 px to its right through its left edge. Both set trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle14_3.Left - 30 = ctrl2.Left) And (triangle14_3.Top = ctrl2.Top) Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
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
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand neighbour must be at exactly Left + 30 on the
                                    ' same row, and its left edge must carry colour 1 or 4.
                                    If (triangle14_3.Left + 30 = ctrl3.Left) And (triangle14_3.Top = ctrl3.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle14_3.Top = triangle14_2.Top
                                            triangle14_3.Left = triangle14_2.Left
                                            triangle14_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more, so a tile snapped above an anchor is also undone
            ' when it lands exactly on a placed odd tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle14_3.Top = ctrl4.Top) And (triangle14_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle14_3") Then
                                    triangle14_3.Enabled = True
                                    triangle14_3.Top = triangle14_2.Top
                                    triangle14_3.Left = triangle14_2.Left
                                    triangle14_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the anchor's top-edge number with this tile's bottom edge. Row 2 is
            ' filled from chiffre3d and chiffre1g whenever trd3 is set.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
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
                If (trd3 = 0) And (trh3 = 0) Then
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

        ' A snap in any case counts as one placed tile, and compteur shows the running total held
        ' in compteurtriangle. Rejected drops leave the handler early and never reach this point.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A release with no suitable anchor nearby ends with no snap, so the tile goes back to
        ' triangle14_2's position. It was never disabled, so it can be dragged again.
        If ((trg1 = 0) And (trg2 = 0) And (trg3 = 0)) Then
            triangle14_3.Top = triangle14_2.Top
            triangle14_3.Left = triangle14_2.Left
        End If

    End Sub

End Class
