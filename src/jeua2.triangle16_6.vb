' Handles the release of the draggable triangle16_6 piece on Panel1. It tries to snap the piece
' against an already placed piece, checks the colors of the touching edges, and opens a calculseul
' window with one arithmetic exercise per touching edge. The anchor searches run in order: anchor
' on the left, then on the right, then above. Each later search runs only when the earlier ones
' found nothing, as recorded in trg1, trg2 and trg3. After an anchor, two exact-position passes
' look for neighbors on the remaining sides, and an overlap pass can still reject the drop. Colors
' and numbers move through shared fields: couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and couleur, chiffred, chiffreg and chiffreb are read after they return.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle16_6. Every path out of the placement
    ''' logic leaves the piece in one of two states. Either it is snapped with Enabled = False,
    ''' which is how every search here recognizes a placed piece, or it is back on triangle16_1's
    ''' position. e.button 2 is the right button and 1 the left one.
    ''' </summary>
    Private Sub triangle16_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_6.MouseUpEvent
        ' A right click hides this piece and shows triangle16_1 in its place. The placement checks
        ' below do not run afterwards.
        If e.button = 2 Then
            triangle16_6.Visible = False
            triangle16_1.Visible = True
            triangle16_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any button other than 1 or 2 still runs the
        ' placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on every release. trg marks that an anchor was found, trd
        ' and trh mark the two extra neighbors, and the suffix 1, 2 or 3 tells which anchor search
        ' succeeded. They decide which exercise rows the window fills and whether the counter
        ' moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this piece's own edges: 2 on the left edge (g), 5 on the right edge (d)
        ' and 8 on the top edge (h), the edge that faces a piece 53 pixels higher. Every exercise
        ' pairs one of these with the number on the neighbor's touching edge.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 8
        ' First anchor search, over the 183 names triangle1_1 to triangle61_5 with odd suffixes 1,
        ' 3 and 5. For each name every control in Panel1 is scanned. Odd-suffixed pieces are the
        ' only ones used as anchors and neighbors; even-suffixed pieces only take part in the
        ' overlap check further down.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed piece is one with Enabled = False. The drop must also be high
                        ' enough: with socle1.Top 500 and a triangle height of 53, this piece's
                        ' Top must be below 447, or no anchor is taken at all.
                        If Not ctrl.Enabled And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle16_1 yields the key "coul16_1d" for that piece's right edge.
                            ' couleur1 has to be assigned before couleur_triangle is called,
                            ' because couleur is read right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' ±10 pixel tolerance around the slot directly right of the anchor
                            ' (ctrl.Left + 30, same Top). Example: anchor at Left 100, Top 200 and
                            ' drop at Left 135, Top 195. That gives 135 - 130 = 5 and 195 - 200 =
                            ' -5, both within range, so the piece snaps to Left 130, Top 200.
                            If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And triangle16_6.Left - (ctrl.Left + 30) <= 10 And triangle16_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right edge must carry color 2 or 4 to touch this
                                ' piece's left edge. Any other color sends the piece back to
                                ' triangle16_1 and ends the handler before the counter.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set to the same edge key before chiffrage is
                                    ' called, and chiffred is read right after. It is kept in
                                    ' chiffre2d as the neighbor operand of exercise row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle16_6.Top = ctrl.Top
                                    triangle16_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop keeps going
                                    ' after a snap, so later controls are compared against the
                                    ' snapped position, not the drop position.
                                    triangle16_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbor pass, run only after an anchor was found on the left. Exact equality is
        ' required here with no tolerance: the neighbor's Left must be exactly this piece's Left
        ' plus 30, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' Key for the neighbor's left edge, which touches this piece's
                                ' right edge (chiffre1d = 5). The color must be 1 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle16_6.Left + 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                    ' A color mismatch undoes the placement. The piece returns to
                                    ' triangle16_1 and is enabled again, because the anchor search
                                    ' already disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbor's number goes into chiffre3g, and trd1
                                        ' switches on exercise row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Upper-neighbor pass. A placed piece exactly 53 pixels higher at the same Left counts:
        ' with this piece at Top 200, Left 130, it must be at Top 147, Left 130. Its bottom edge
        ' (b, color 3 or 4) touches this piece's top edge (8).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds exercise row 3, which trh1 switches on.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over even-suffixed names (2, 4, 6). If another placed piece of this
        ' orientation has exactly the same Top and Left, the drop is rejected and the piece goes
        ' back to triangle16_1, enabled. The neighbor flags may already be set by now, but Exit
        ' Sub skips both the exercise window and the counter.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' The name test leaves out triangle16_6 itself, which after a snap is
                            ' disabled and sits exactly at this position.
                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                triangle16_6.Enabled = True
                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for each accepted drop. Row 1 (chiffre1,
        ' chiffre2, signe1) pairs the anchor's number with this piece's left edge. Rows 2 and 3
        ' are filled only when trd1 or trh1 found a neighbor.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, each shown through the sign text. Subtraction puts the larger number
            ' first: chiffre2d 1 against chiffre1g 2 shows 2 - 1. Any other operation value leaves
            ' the row's texts untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. That value picks
                ' which factor is shown first. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbor's left-edge number with this piece's right edge (5).
            ' It follows the same operand-order rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbor's bottom-edge number with this piece's top edge (8).
            ' It follows the same operand-order rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbor show "/" in both operands and in the result field, and that
            ' result field is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' The total field is disabled only when neither extra row exists, that is when the
            ' window holds row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows 2 and 3 get it only if their neighbor was found.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second anchor search, reached only when no anchor was found on the left. Here the anchor
        ' lies to the right, so the slot is ctrl.Left - 30. The anchor's left edge (g, color 1 or
        ' 4) touches this piece's right edge (5).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200 and drop at Left 165 gives 165 - 170
                                ' = -5, within range, so the piece snaps to Left 170 at the
                                ' anchor's Top.
                                If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And triangle16_6.Left - (ctrl.Left - 30) <= 10 And triangle16_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_6.Top = ctrl.Top
                                        triangle16_6.Left = ctrl.Left - 30
                                        triangle16_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch and is not read
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor pass for this layout. A placed piece exactly 30 pixels to the left at
            ' the same Top counts. Its right edge (d, color 2 or 4) pairs with this piece's left
            ' edge (2) and is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            ' Re-enabling is needed because the anchor search
                                            ' already disabled the piece.
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper-neighbor pass, identical to the one in the first layout. It records into trh2
            ' and reuses the shared chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as in the first layout. It runs before the window opens, so a
            ' rejected drop produces no exercise and no count.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's left-edge number chiffre2g with this piece's right
            ' edge (5). Row 2 uses the left neighbor (chiffre3d with 2), and row 3 the upper
            ' neighbor (chiffre4b with 8).
            If trg2 = 1 Then
                Dim calc2 As New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first, as in the first layout. chiffre2g 9 against chiffre1d
                    ' 5 shows 9 - 5.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor search, only when neither side produced an anchor. The anchor now lies
        ' above, so the slot is 53 pixels below it (ctrl.Top + 53) at the same Left. The anchor's
        ' bottom edge (b, color 3 or 4) touches this piece's top edge (8).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And triangle16_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100 and drop at Top 158 gives 158 - 100 -
                                ' 53 = 5, within range, so the piece snaps to Top 153 at the
                                ' anchor's Left.
                                If triangle16_6.Top - ctrl.Top - 53 <= 10 And triangle16_6.Top - ctrl.Top - 53 >= -10 And triangle16_6.Left - ctrl.Left <= 10 And triangle16_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle16_6.Top = ctrl.Top + 53
                                        triangle16_6.Left = ctrl.Left
                                        triangle16_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbor pass for this layout. A piece exactly 30 pixels to the left
            ' contributes its right edge (d, color 2 or 4) as chiffre3d, paired with this piece's
            ' left edge (2).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' With the top edge taken by the anchor, the third row uses the piece exactly 30
            ' pixels to the right. Its left edge (g, color 1 or 4) goes into chiffre4g and pairs
            ' with this piece's right edge (5). So trh3 marks a right neighbor, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_6.Left + 30 = ctrl3.Left And triangle16_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as in the other two layouts, checked before the window is
            ' created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's bottom-edge number chiffre2b with this piece's top edge
            ' (8). Row 2 uses the left neighbor (chiffre3d with 2). Row 3, unlike the other
            ' layouts, uses the right neighbor (chiffre4g with 5).
            If trg3 = 1 Then
                Dim calc3 As New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger operand first for subtraction. chiffre4g 3 against chiffre1d 5
                        ' shows 5 - 3.
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' None of the three searches found an anchor, so the piece returns to triangle16_1's
        ' position. Enabled is not touched, because only a successful snap disables the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_6.Top = triangle16_1.Top
            triangle16_6.Left = triangle16_1.Left
        End If
        ' compteurtriangle counts accepted placements and is shown in compteur. Rejected drops
        ' leave earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
