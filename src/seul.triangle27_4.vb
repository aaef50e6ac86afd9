' Handles dropping the triangle27_4 tile on the Panel1 board. It tries to snap the tile next to an
' already placed odd-suffixed tile, checks that each touching edge has an accepted colour code,
' and then opens a calculseul form with one arithmetic exercise per touching edge. Placement is
' tried in three fixed modes, in order: to the right of, to the left of, then below a placed tile.
' A later mode runs only if the earlier ones found no anchor. Board state comes only from control
' names, positions and Enabled flags, and colour and digit lookups pass through shared fields, so
' each key string must be set just before its call. Every rejected drop sends the tile back to
' triangle27_1's position and leaves the counter unchanged.
Imports AxTransPicture
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the mouse is released over the tile. Mode 1 sets trg1, mode 2 sets trg2 and mode 3
    ''' sets trg3. The trd/trh flags of the same mode record whether a second or third neighbour
    ''' edge matched. Those flags decide which rows of the exercise form get filled.
    ''' </summary>
    Private Sub triangle27_4_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle27_4.MouseUpEvent
        ' A right-click hides this tile and brings triangle27_5 to the front in its place. The
        ' placement logic below does not run for triangle27_4.
        If e.button = 2 Then
            triangle27_4.Visible = False
            triangle27_5.Visible = True
            triangle27_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. Any button value other than 1 or 2 still runs
        ' the placement logic below, but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are fields, not locals, so they must be zeroed on every drop. Otherwise
        ' values left from an earlier drop would add rows to the new form or bump the counter
        ' wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own fixed edge digits. Later chiffre1g is paired with a
        ' neighbour's d digit, chiffre1d with a g digit and chiffre1h with a b digit, each pair
        ' forming one exercise row.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 7
        ' Mode 1 looks for a placed anchor tile. Names are built as triangle1_1 up to
        ' triangle61_5, using odd suffixes 1, 3 and 5 only. That gives 183 names, and each name is
        ' matched by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor counts only if it is placed (disabled) and the tile was
                        ' dropped higher than socle1.Top minus one tile height. A drop down at the
                        ' base never snaps through this mode.
                        If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' triangle12_3 this gives "12_3", so couleur1 becomes "coul12_3d".
                            ' couleur is read right after couleur_triangle(), so the call is
                            ' relied on to set it from couleur1. The lookup runs for every placed
                            ' anchor, even ones too far away to match.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is 30 px right of the anchor, with ±10 px slack on
                            ' each axis. Example: anchor at Left 100, Top 200; a drop at Left 136,
                            ' Top 195 gives 136 − 130 = 6 and 195 − 200 = −5, both in range, so
                            ' the tile snaps to Left 130, Top 200.
                            If (triangle27_4.Top - ctrl.Top <= 10) And (triangle27_4.Top - ctrl.Top >= -10) And (triangle27_4.Left - (ctrl.Left + 30) <= 10) And (triangle27_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d edge must have colour code 3 or 4. Across this
                                ' handler, d edges accept 3 or 4, g edges accept 2 or 4, and b
                                ' edges accept 1 or 4, so code 4 passes every edge test.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() works like couleur_triangle(): it reads the key
                                    ' in chiffre, and the code then takes the anchor's digit from
                                    ' chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle27_4.Top = ctrl.Top
                                    triangle27_4.Left = (ctrl.Left + 30)
                                    ' Disabling the tile marks it as placed, because every scan in
                                    ' this handler treats Enabled = False as "tile on the board".
                                    ' The loops keep running after a snap, so a later control can
                                    ' still trigger a rejection.
                                    triangle27_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This check looks for a second placed odd-suffixed tile touching the snapped tile's other
        ' side. Exact equality is enough here because the tile has just been moved onto grid
        ' coordinates taken from a placed control.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour's g edge is the one that faces this
                                ' tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: if the tile snapped to Left 130, Top 200, a neighbour
                                ' must sit at exactly Left 160, Top 200.
                                If (triangle27_4.Left + 30) = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the tile, which undoes
                                        ' the Enabled = False from the snap so the tile can be
                                        ' dragged again.
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This check looks for a placed tile directly above. 53 px is the vertical offset this
        ' handler uses between stacked tiles. Example: a tile at Top 253, Left 130 needs a
        ' neighbour at Top 200, Left 130, and that neighbour's b edge must be code 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle27_4.Top - 53) = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        triangle27_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This check rejects the drop if a placed even-suffixed tile (2, 4 or 6) already sits at
        ' exactly the tile's spot; the name test stops the tile matching itself. It runs even when
        ' mode 1 did not snap, using the raw drop position, and a hit exits before modes 2 and 3
        ' are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                triangle27_4.Enabled = True
                                triangle27_4.Top = triangle27_1.Top
                                triangle27_4.Left = triangle27_1.Left
                                triangle27_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful mode opens a fresh calculseul form. Row 1 always holds the anchor pair,
        ' and rows 2 and 3 hold the optional neighbour pairs.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the exercise type: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". For 2 and 4, the operand that compares greater is written first. Example:
            ' chiffre2d = 3 and chiffre1g = 4 shows "4 - 3".
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2·Rnd + 1) is
                ' always 1 or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, so the operands are
                ' swapped.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g digit with this tile's chiffre1d, using the same
            ' operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b digit with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching neighbour are shown as "/", and their answer boxes are
            ' disabled so they cannot be filled in.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are missing. If either row
            ' exists, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, a "nombrechiffre x" label is set next to every operand of
            ' each row that exists; rows 2 and 3 only when their flags are set.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 is tried only when mode 1 found no anchor. It targets the spot 30 px left of a
        ' placed odd-suffixed tile and tests that tile's g edge. Example: anchor at Left 100, Top
        ' 200 accepts drops at Left 60 to 80 and Top 190 to 210, and snaps to Left 70, Top 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle27_4.Top - ctrl.Top <= 10) And (triangle27_4.Top - ctrl.Top >= -10) And (triangle27_4.Left - (ctrl.Left - 30) <= 10) And (triangle27_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle27_4.Top = ctrl.Top
                                        triangle27_4.Left = ctrl.Left - 30
                                        triangle27_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by mode 2 and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This check looks for a placed tile exactly 30 px further left. Its d edge faces this
            ' tile and must be code 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle27_4.Left - 30) = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This check looks for a placed tile 53 px above, exactly as in mode 1. Its digit also
            ' lands in chiffre4b, the field mode 1 uses for the same edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle27_4.Top - 53) = ctrl3.Top And triangle27_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-suffix overlap check as in mode 1, now applied to the spot
            ' chosen by mode 2 (or to the raw drop spot if mode 2 did not snap).
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 2 the pairs are row 1 = chiffre2g with chiffre1d, row 2 = chiffre3d with
            ' chiffre1g, and row 3 = chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The anchor here is on the right, so its g digit is paired with this tile's d
                ' digit, unlike mode 1.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' The left neighbour's d digit is paired with this tile's g digit.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' The upper neighbour is handled exactly as in mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 runs only when neither side mode found an anchor. It targets 53 px below a placed
        ' odd-suffixed tile, with ±10 px slack, and tests that tile's b edge. Example: an anchor
        ' at Top 200, Left 100 accepts Top 243 to 263 and Left 90 to 110.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle27_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle27_4.Top - ctrl.Top - 53 <= 10) And (triangle27_4.Top - ctrl.Top - 53 >= -10) And (triangle27_4.Left - ctrl.Left <= 10) And (triangle27_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile snaps to exactly one row height below the
                                        ' anchor, lined up on its Left.
                                        triangle27_4.Top = ctrl.Top + 53
                                        triangle27_4.Left = ctrl.Left
                                        triangle27_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle27_4.Top = triangle27_1.Top
                                        triangle27_4.Left = triangle27_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This check looks for a placed tile exactly 30 px to the left. A match fills row 2
            ' through trd3 with that tile's d digit.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle27_4.Left - 30) = ctrl2.Left And triangle27_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This check looks for a placed tile exactly 30 px to the right. Its g digit fills row
            ' 3 through trh3, so in this mode row 3 holds a side neighbour rather than an upper
            ' one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle27_4.Left + 30) = ctrl3.Left And triangle27_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle27_4.Top = triangle27_1.Top
                                            triangle27_4.Left = triangle27_1.Left
                                            triangle27_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap rejection, applied to the mode 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle27_4.Top = ctrl4.Top And triangle27_4.Left = ctrl4.Left And ctrl4.Name <> "triangle27_4" Then
                                    triangle27_4.Enabled = True
                                    triangle27_4.Top = triangle27_1.Top
                                    triangle27_4.Left = triangle27_1.Left
                                    triangle27_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 3 the pairs are row 1 = chiffre2b with chiffre1h, row 2 = chiffre3d with
            ' chiffre1g, and row 3 = chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no mode snapped the tile, it returns to triangle27_1's position. Rejected drops have
        ' already been reset and have exited before reaching this line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle27_4.Top = triangle27_1.Top
            triangle27_4.Left = triangle27_1.Left
        End If
        ' Exactly one mode can snap per drop, so the placed-tile counter rises by one for each
        ' accepted drop, and the label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
