' Handles the mouse release on one draggable triangle tile inside a WinForms form: it snaps the
' tile beside already placed tiles, checks that the touching edges have compatible colours, and
' opens a calculation form built from the edge numbers. Placement is tried in up to three orders:
' first against a neighbour on its left, then against one on its right, then against one below.
' Each attempt snaps the tile, then checks the other sides and any overlap. A failed check puts
' the tile back at its twin's position and jumps to the end label. All the state lives in
' form-level fields that couleur_triangle and chiffrage read and write.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle18_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_1.MouseUpEvent
        ' The right button swaps which tile of the pair is visible. The rest of the handler does not
        ' run afterwards.
        If e.button = 2 Then
            triangle18_1.Visible = False
            triangle18_2.Visible = True
            triangle18_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other buttons, such as the middle one,
        ' still run the placement below but leave the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags record, for each attempt, whether a neighbour matched on the
        ' anchoring side, on the opposite side, and below. They must start at zero on each release
        ' because the later blocks pick their path from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this tile's own left, right and bottom edges. They are
        ' paired with each neighbour's number when the calculation rows are built.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 9
        ' Attempt one checks every even-suffixed tile, triangle1_2 to triangle61_6, as a possible
        ' neighbour on the left. Names with no matching control are skipped, because only an exact
        ' Name match is used.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed, since this handler disables a tile
                        ' once it has been snapped. Only tiles whose top lies above socle1's top
                        ' minus one tile height are used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle18_2" gives "coul18_2d". The trailing letter picks which
                            ' edge of that neighbour is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop snaps when it lies within 10 pixels both ways of the spot
                            ' 30 pixels right of the neighbour. For example, a neighbour at Left
                            ' 100, Top 200 and a drop at Left 135, Top 195 differ by 5 and −5, so
                            ' the tile moves to Left 130, Top 200.
                            If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left + 30) <= 10 And triangle18_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The edge is accepted when couleur is 2 or 4. On the left
                                ' neighbour's right edge, couleur 4 is accepted on every side
                                ' checked in this handler, while 2 is accepted only on right
                                ' edges.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is handed the same key and its result for a right
                                    ' edge is read back from chiffred. It is kept in chiffre2d for
                                    ' row one of the calculation form.
                                    chiffre2d = chiffred
                                    triangle18_1.Top = ctrl.Top
                                    triangle18_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so other tiles'
                                    ' handlers see it as an anchor in the same way.
                                    triangle18_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the tile back on its twin
                                    ' triangle18_2 and skips everything, including the move
                                    ' counter. The tile is still enabled here because it had not
                                    ' been snapped.
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    GoTo A4
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Attempt one then checks whether some placed tile sits exactly 30 pixels to the right. An
        ' exact match is needed, which the snap above makes possible.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor search, this search has no height limit against
                            ' socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right neighbour's left edge is keyed with "g" and must have
                                ' couleur 3 or 4.
                                If triangle18_1.Left + 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the snap is undone and Enabled is
                                        ' restored. Without that, the tile would stay marked as
                                        ' placed at its twin's spot.
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        GoTo A4
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This block looks for a placed tile exactly 53 pixels below at the same Left, using its
        ' top edge key "h".
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                    ' A top edge is accepted with couleur 1 or 4. Its number goes
                                    ' to chiffre4h and becomes row three.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        triangle18_1.Enabled = True
                                        GoTo A4
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check looks at the odd-suffixed tiles _1, _3 and _5. If any placed one has
        ' exactly this tile's position, the placement is rejected, which stops two tiles from
        ' sharing a slot. It runs even when attempt one did not snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The tile itself is excluded by name, because it has just been
                            ' disabled at this position and would otherwise always match.
                            If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                triangle18_1.Enabled = True
                                triangle18_1.Top = triangle18_2.Top
                                triangle18_1.Left = triangle18_2.Left
                                triangle18_1.Enabled = True
                                GoTo A4
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The calculation form opens only after the anchor matched and both the side checks and
        ' the overlap check passed. Any earlier GoTo skips it.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each successful drop. The fields
            ' are filled after Show, so they are set on the visible form.
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation value picks the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides.
            ' With any other value, row one gets no numbers or sign.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number comes first. For example, with chiffre2d 2 and
                ' chiffre1g 3, chiffre1 shows 3 and chiffre2 shows 2.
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
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Each order of the two factors is chosen about half
                ' the time.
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
                ' Division orders the pair like subtraction, putting the larger number first as
                ' the dividend.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's left edge, chiffre3g, with this tile's right
            ' edge, chiffre1d. The same four operation cases are used.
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
            ' Row three pairs the lower neighbour's number with this tile's bottom edge number
            ' chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no neighbour is shown as "/" and its result box is disabled, so only real
            ' edge pairs can be answered.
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
            ' The total box is disabled only when row one is the only filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels are prefixed with
            ' nombrechiffre and " x". Rows shown as "/" keep their labels unchanged.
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


        ' Attempt two runs only if no left neighbour anchored the tile. It looks for a placed tile
        ' whose left-edge key "g" lies to the right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The drop must lie within 10 pixels of the spot 30 pixels left of
                                ' the neighbour. The tile then snaps to exactly ctrl.Left − 30 at
                                ' the neighbour's Top.
                                If triangle18_1.Top - ctrl.Top <= 10 And triangle18_1.Top - ctrl.Top >= -10 And triangle18_1.Left - (ctrl.Left - 30) <= 10 And triangle18_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_1.Top = ctrl.Top
                                        triangle18_1.Left = ctrl.Left - 30
                                        triangle18_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It records that the
                                        ' tile was anchored by its right side.
                                        gauche = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        GoTo A4
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile anchored on its right, the second side checked is a placed tile
            ' exactly 30 pixels to the left, using its right-edge key "d".
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The exact offset works because the snap above placed the
                                    ' tile on whole 30-pixel steps from its anchor.
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            GoTo A4
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This block looks for the tile below in the same way as in attempt one. Its number
            ' goes to the shared chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The 53-pixel step is the vertical distance between a tile
                                    ' and the one under it, as in the snap of attempt three.
                                    If triangle18_1.Top + 53 = ctrl3.Top And triangle18_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            GoTo A4
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check is the same as the one in attempt one. It runs even if attempt
            ' two found no anchor, and then compares the unsnapped drop position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    GoTo A4
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row one pairs the anchor's left edge, chiffre2g, with this tile's right edge,
            ' chiffre1d. This is the mirror of attempt one.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number again goes first for subtraction. The same rule is
                    ' repeated below for division.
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
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row two pairs the left neighbour's right edge, chiffre3d, with this tile's left
                ' edge, chiffre1g.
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
                ' Row three uses the same pairing of chiffre4h with chiffre1b as in attempt one.
                If trh2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The blanking and total rules match attempt one, but they use this attempt's trd2
                ' and trh2 flags.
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
                ' The multiplier prefixes follow the same row flags as the blanking above.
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
        ' Attempt three runs only when neither side anchor matched. It tries to seat the tile
        ' directly on top of a placed tile by using that tile's top edge key "h".
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the drop with the spot one step above the
                                ' neighbour. For example, a neighbour at Top 300 and a drop at Top
                                ' 240 give 240 − 300 + 53 = −7, which is within range, so the tile
                                ' snaps to Top 247.
                                If triangle18_1.Top - ctrl.Top + 53 <= 10 And triangle18_1.Top - ctrl.Top + 53 >= -10 And triangle18_1.Left - ctrl.Left <= 10 And triangle18_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' After the snap the tile sits exactly 53 pixels above its
                                        ' anchor at the same Left.
                                        triangle18_1.Top = ctrl.Top - 53
                                        triangle18_1.Left = ctrl.Left
                                        triangle18_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_1.Top = triangle18_2.Top
                                        triangle18_1.Left = triangle18_2.Left
                                        GoTo A4
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once anchored from below, the left side is checked against a placed tile exactly 30
            ' pixels to the left, using its "d" edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match stores the right-edge number in chiffre3d, which row
                                    ' two of this attempt reads.
                                    If triangle18_1.Left - 30 = ctrl2.Left And triangle18_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            GoTo A4
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right side is then checked against a placed tile exactly 30 pixels to the right,
            ' using its "g" edge. Its number goes to chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_1.Left + 30 = ctrl3.Left And triangle18_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' A match here sets the same trd3 flag as the
                                            ' left-side match. Either neighbour therefore enables
                                            ' row two.
                                            trd3 = 1
                                        Else
                                            triangle18_1.Top = triangle18_2.Top
                                            triangle18_1.Left = triangle18_2.Left
                                            triangle18_1.Enabled = True
                                            GoTo A4
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap rejection is the same as in the other two attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_1.Top = ctrl4.Top And triangle18_1.Left = ctrl4.Left And ctrl4.Name <> "triangle18_1" Then
                                    triangle18_1.Enabled = True
                                    triangle18_1.Top = triangle18_2.Top
                                    triangle18_1.Left = triangle18_2.Left
                                    triangle18_1.Enabled = True
                                    GoTo A4
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one here pairs the anchor's top-edge number, chiffre2h, with this tile's bottom
            ' edge number chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row two is built from chiffre3d and chiffre1g whenever trd3 is 1.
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
                ' trh3 is cleared at the start of the handler, and no branch of this attempt sets
                ' it. So this block does not run, and row three is blanked by the check below.
                If trh3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' A side row with no match shows "/", and its result box is disabled.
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
                ' With neither trd3 nor trh3 set, only row one is filled, so the total box is
                ' disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The multiplier prefixes here follow trd3 and trh3 in the same way as in the
                ' other attempts.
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
        ' The placement counter goes up only when one of the three attempts anchored the tile and
        ' no rejection jumped past this point. compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If nothing anchored the tile, it goes back to its twin's position. It stays enabled, so
        ' it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_1.Top = triangle18_2.Top
            triangle18_1.Left = triangle18_2.Left
        End If
' Every rejection jumps here, which skips the calculation form, the counter and the fallback reset
' above.
A4:
    End Sub
End Class
