' Handles the mouse release of the triangle44_2 tile on Panel1 by trying three docking modes in
' order against placed (disabled) odd-numbered triangles: to the right of one, to the left of one,
' then under one. Each mode snaps the tile within a 10-pixel window and reads the touching edge's
' colour code through couleur1, couleur_triangle and couleur. It reads that edge's number through
' chiffre and chiffrage, then looks for up to two more neighbours at exact grid offsets. A wrong
' colour, or an overlap with a placed even-numbered triangle, sends the tile back to
' triangle44_1's position. On success a calculseul form gets one to three number pairs with the
' operator picked by operation, and the placement counter goes up.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Results travel through form-level fields. trg/trd/trh flags record which rows matched, with
    ''' the digit naming the docking mode. chiffre2x, chiffre3x and chiffre4x hold the neighbours'
    ''' edge numbers that the calculseul rows are built from.
    ''' </summary>
    Private Sub triangle44_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_2.MouseUpEvent
        ' Right button hides this tile and shows triangle44_3 in front. The placement checks below
        ' do not run after a right release.
        If e.button = 2 Then
            triangle44_2.Visible = False
            triangle44_3.Visible = True
            triangle44_3.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag by clearing _mouseDown; other buttons besides the right one
        ' still fall through to the placement tests.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Every flag is cleared on each release so a match from an earlier drop cannot leak into
        ' this one. Digits 1, 2 and 3 name the docking mode (right of, left of, under); g, d and h
        ' name the first, second and third calculation row.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own edge numbers: left (g), right (d) and top (h). The calculation rows pair
        ' each one with the facing edge of a neighbour.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 2

        ' Mode 1 scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only. A
        ' name with no control in Panel1 simply never matches.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is compared against every control in the panel, so the scan
                ' costs 183 names times the number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor only counts while the dropped tile's Top is more than one tile
                        ' height above socle1's Top; drops lower than that skip mode 1 entirely.
                        If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 yields the key coul12_3d for that anchor's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tile must be within 10 pixels of the slot 30 pixels right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and drop at Left 137,
                            ' Top 195 give differences 7 and -5, so the tile snaps to Left 130,
                            ' Top 200.
                            If (triangle44_2.Top - ctrl.Top <= 10) And (triangle44_2.Top - ctrl.Top >= -10) And (triangle44_2.Left - (ctrl.Left + 30) <= 10) And (triangle44_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' A right edge is accepted for codes 1 and 4 only.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' After chiffrage runs on the key in chiffre, the anchor's
                                    ' edge number is read from chiffred and kept in chiffre2d for
                                    ' the first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle44_2.Top = ctrl.Top
                                    triangle44_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state every scan uses to recognise anchors and neighbours.
                                    triangle44_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle44_1's
                                    ' position and the handler ends, so later candidates are not
                                    ' tried.
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' For the second row of mode 1, exact equality is enough because the tile has just been
        ' snapped onto its anchor's grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels right at the same Top;
                                ' its left (g) edge then faces this tile's right edge.
                                If triangle44_2.Left + 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                    ' Left edges accept codes 2 and 4. A mismatch undoes the snap,
                                    ' re-enables the tile so it can be dragged again, and leaves
                                    ' before any form opens.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third row of mode 1 looks for a placed odd triangle directly above.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Above means exactly 53 pixels higher at the same Left. That
                                ' neighbour's bottom (b) edge meets this tile's top edge.
                                If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'chiffre pour déplacement seulement
        For h = 1 To 61
            ' Even-numbered triangles are only checked for overlap. A placed one at exactly this
            ' position means the slot is taken, so the tile is sent back. This runs whether or not
            ' mode 1 docked.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because this tile is itself even-numbered and,
                            ' once snapped, is disabled at exactly this position.
                            If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                triangle44_2.Enabled = True
                                triangle44_2.Top = triangle44_1.Top
                                triangle44_2.Left = triangle44_1.Left
                                triangle44_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Mode 1 docked, so a new calculseul form is opened, Timer2 is started and valide is set
        ' to 1; the rows below are then written into the form's boxes.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the exercise: 1 adds with the anchor's number first, 2 subtracts and
            ' 4 divides with the larger number first, and 3 multiplies in random order.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger first. Example: chiffre2d 4 and chiffre1g 6 fail the test, so 6 is
                ' written before 4 and the row reads 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, giving each order an even
                ' chance; Randomize reseeds the generator on every call.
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
                ' Division uses the same larger-first rule. With 6 and 3 in either slot the row
                ' reads 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's left number chiffre3g with this tile's
            ' right number chiffre1d, using the same operator rules.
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

            ' The third row pairs the upper neighbour's bottom number chiffre4b with this tile's
            ' top number chiffre1h.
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

            ' A row with no neighbour shows "/" in its numbers and its answer box, and the box is
            ' disabled so only matched pairs can be answered.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' The third row gets the same blanking when nothing was found above.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With only the first row filled there is nothing to total, so the total box is
            ' blanked and locked as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's two number labels get nombrechiffre
            ' followed by " x". The first row always qualifies; the others only when they matched.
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

        ' Mode 2 runs only when mode 1 did not dock. The tile goes 30 pixels left of a placed odd
        ' triangle, so the anchor's left (g) edge is the one that must match.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, now centred on Left - 30. Example:
                                ' anchor at Left 100 and drop at Left 65 give 65 - 70 = -5, so the
                                ' tile snaps to Left 70.
                                If (triangle44_2.Top - ctrl.Top <= 10) And (triangle44_2.Top - ctrl.Top >= -10) And (triangle44_2.Left - (ctrl.Left - 30) <= 10) And (triangle44_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_2.Top = ctrl.Top
                                        triangle44_2.Left = ctrl.Left - 30
                                        triangle44_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, recording that the
                                        ' tile docked on its anchor's left side.
                                        gauche = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the second row of mode 2, a neighbour must sit exactly 30 pixels further left.
            ' Its right (d) edge faces this tile's left edge and passes with codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The offset is negative here because the neighbour lies on
                                    ' the left, unlike mode 1's right-hand test.
                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third row of mode 2 repeats mode 1's upper-neighbour test, sharing the chiffre4b
            ' field but raising its own flag trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Exactly 53 pixels up at the same Left, and any code from 1
                                    ' to 4 is accepted.
                                    If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'chiffre pour déplacement seulement
            For h = 1 To 61
                ' The overlap check against placed even triangles is repeated for mode 2 and runs
                ' whether or not this mode docked.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the mode 2 form, the first row pairs the anchor's left number chiffre2g with this
            ' tile's right number chiffre1d, ordered by operation as in mode 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's right number chiffre3d with this
                ' tile's left number chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row uses the same upper pairing of chiffre4b and chiffre1h as mode 1.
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

                ' Rows of mode 2 that found no neighbour are shown as "/" and locked, as in mode
                ' 1.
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

                ' The multiplier prefix is applied only to rows that mode 2 actually filled.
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

        ' Mode 3 runs only when neither side docking worked. The tile goes under a placed odd
        ' triangle with its top facing the anchor's bottom (b) edge, and any code from 1 to 4 is
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the anchor. Example:
                                ' anchor at Top 200 and drop at Top 258 give 258 - 200 - 53 = 5,
                                ' so the tile snaps to Top 253 at the anchor's Left.
                                If (triangle44_2.Top - ctrl.Top - 53 <= 10) And (triangle44_2.Top - ctrl.Top - 53 >= -10) And (triangle44_2.Left - ctrl.Left <= 10) And (triangle44_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile is placed one tile step lower than its anchor,
                                        ' which is the reverse of the 53-pixel upward test used by
                                        ' the other modes.
                                        triangle44_2.Top = ctrl.Top + 53
                                        triangle44_2.Left = ctrl.Left
                                        triangle44_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For the second row of mode 3, a left neighbour's right (d) edge must show code 1 or
            ' 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third row of mode 3 is a right neighbour, not an upper one. Despite the flag's
            ' name, trh3 and chiffre4g record that neighbour's left (g) edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 pixels right at the same
                                    ' Top, and its left edge passes only with codes 2 or 4.
                                    If triangle44_2.Left + 30 = ctrl3.Left And triangle44_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            'chiffre pour déplacement seulement
            For h = 1 To 61
                ' The overlap check against placed even triangles is repeated again for mode 3.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the mode 3 form, the first row pairs the upper anchor's bottom number chiffre2b
            ' with this tile's top number chiffre1h.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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

                ' The second row pairs the left neighbour's chiffre3d with this tile's left number
                ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The third row pairs the right neighbour's chiffre4g with this tile's right
                ' number chiffre1d, with the larger number first for subtraction and division.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Rows of mode 3 that found no neighbour are blanked and locked, as in the other
                ' modes.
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

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the prefix is added only to the rows mode 3 filled.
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

        ' When no mode docked, the tile returns to triangle44_1's position, and no form opens and
        ' no count is added.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_2.Top = triangle44_1.Top
            triangle44_2.Left = triangle44_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Drops
        ' rejected earlier leave through Exit Sub and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
