Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every path ends in one of three ways: the piece is snapped and a calculseul window opens, it
    ''' is moved back onto triangle61_1's position, or (right click) it is hidden. Each Exit Sub
    ''' below leaves compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle61_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_6.MouseUpEvent
        ' A right click swaps this piece for triangle61_1. It shows and raises triangle61_1
        ' without moving it, and leaves before any placement logic runs.
        If e.button = 2 Then
            triangle61_6.Visible = False
            triangle61_1.Visible = True
            triangle61_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared drag flag. A middle-button release still runs the
        ' placement logic but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values. chiffre1g is paired with a neighbour touching
        ' its left side, chiffre1d with one on its right, and chiffre1h with one above it.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 6

        ' Mode 1 tries to place this piece immediately to the right of a locked odd-numbered
        ' triangle (suffix _1, _3 or _5), so that neighbour's "d" edge meets this piece's left
        ' edge.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by building each candidate name and comparing it against
                ' every control in Panel1. The lookup therefore walks the whole panel for each of
                ' the 183 names.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only locked pieces count as anchors. A drop at or below socle1.Top minus
                        ' one triangle height is treated as not on the board, so this mode never
                        ' snaps there.
                        If ctrl.Enabled = False And triangle61_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur1 is set before couleur_triangle runs and
                            ' couleur is tested after it, so the two must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is the snap tolerance: the drop must be within ±10 px of the
                            ' slot 30 px right of the anchor, both vertically and horizontally.
                            ' Example: anchor at Left 100, Top 200 and drop at Left 125, Top 207
                            ' gives 125 − 130 = −5 and 207 − 200 = 7, so the piece snaps to (130,
                            ' 200).
                            If (triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10 And (triangle61_6.Left - (ctrl.Left + 30) <= 10 And triangle61_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Any of codes 1–4 allows this edge to be attached from the right.
                                ' Any other code sends the piece back and ends the handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set before chiffrage runs and chiffred is read
                                    ' after it. The result becomes the neighbour's half of the
                                    ' first operand pair.
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the grid slot. The later
                                    ' neighbour and overlap checks use exact equality, so they
                                    ' rely on this exact offset.
                                    triangle61_6.Top = ctrl.Top
                                    triangle61_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as locked, the same state this
                                    ' handler requires of anchors and neighbours. A later failure
                                    ' must set Enabled back to True.
                                    triangle61_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The edge code rejects the attachment. The piece has not been
                                    ' disabled yet, so only its position is restored.
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        'droite
        If trg1 = 1 Then
            ' Once snapped in mode 1, the handler looks for a locked piece sitting exactly 30 px
            ' further right at the same Top. That piece's "g" edge touches this piece's right
            ' edge.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects the left-edge code of the candidate,
                                ' built the same way as couleur1 above.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This check uses exact equality rather than the ±10 px tolerance,
                                ' because this piece was just snapped onto the grid.
                                If (triangle61_6.Left + 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top) Then
                                    ' A left edge may only touch here with code 2 or 4. On
                                    ' rejection, the already-snapped piece is unlocked and sent
                                    ' back.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d to form the second
                                        ' operand pair.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled must be restored here because the snap above
                                        ' disabled the piece. Otherwise it would stay locked at
                                        ' triangle61_1's position.
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next d
            Next c

        End If
        ' This block looks for a locked piece exactly one row (53 px) above. Its "b" edge touches
        ' this piece's top edge, which is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' "Above" means a Top smaller by exactly 53 at the same Left.
                                ' Example: this piece at Top 253 matches a neighbour at Top 200.
                                If (triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left) Then
                                    ' Only codes 3 and 4 are accepted for a bottom edge touching
                                    ' this piece from above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next g
            Next f
        End If
        ' This overlap guard refuses the drop if a locked even-numbered triangle (_2, _4, _6)
        ' already occupies exactly this position. The piece itself is excluded by name. The guard
        ' runs even when no snap happened, but then it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A hit unlocks the piece, returns it to triangle61_1's position and
                            ' leaves. This skips the calculseul window and the counter even if
                            ' neighbours were already found.
                            If (triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6") Then
                                triangle61_6.Enabled = True
                                triangle61_6.Top = triangle61_1.Top
                                triangle61_6.Left = triangle61_1.Left
                                triangle61_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i


        Next h

        ' Mode 1 succeeded, so a calculseul window is built. Slot 1 always holds the anchor pair,
        ' and slots 2 and 3 hold the right and upper pairs when present.
        If trg1 = 1 Then
            ' A new window is created and shown on every successful drop. Its fields are filled
            ' after Show, so they update while the window is already visible.
            Dim mainfen1 As New calculseul
            mainfen1.Show()
            ' operation selects the arithmetic. Addition keeps the neighbour value first.
            If operation = 1 Then
                mainfen1.chiffre1.Text = chiffre2d
                mainfen1.chiffre2.Text = chiffre1g
                mainfen1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the larger value goes first. When the values are equal, the
                ' Else branch puts this piece's value first, which gives the same text. Example:
                ' chiffre2d = 3 and chiffre1g = 1 shows "3 - 1".
                If chiffre2d > chiffre1g Then
                    mainfen1.chiffre1.Text = chiffre2d
                    mainfen1.chiffre2.Text = chiffre1g
                Else
                    mainfen1.chiffre1.Text = chiffre1g
                    mainfen1.chiffre2.Text = chiffre2d
                End If
                mainfen1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. 2·Rnd() lies in [0, 2), so Int(2·Rnd() +
                ' 1) is 1 or 2, each about half the time. Randomize reseeds from the timer before
                ' each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    mainfen1.chiffre1.Text = chiffre2d
                    mainfen1.chiffre2.Text = chiffre1g
                Else
                    mainfen1.chiffre1.Text = chiffre1g
                    mainfen1.chiffre2.Text = chiffre2d
                End If
                mainfen1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so the shown quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    mainfen1.chiffre1.Text = chiffre2d
                    mainfen1.chiffre2.Text = chiffre1g
                Else
                    mainfen1.chiffre1.Text = chiffre1g
                    mainfen1.chiffre2.Text = chiffre2d
                End If
                mainfen1.signe1.Text = ":"
            End If
            ' The second pair appears only if a right neighbour was found. It pairs that
            ' neighbour's left-edge value chiffre3g with this piece's chiffre1d, using the same
            ' ordering rules per operation as the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    mainfen1.chiffre3.Text = chiffre3g
                    mainfen1.chiffre4.Text = chiffre1d
                    mainfen1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        mainfen1.chiffre3.Text = chiffre3g
                        mainfen1.chiffre4.Text = chiffre1d
                    Else
                        mainfen1.chiffre3.Text = chiffre1d
                        mainfen1.chiffre4.Text = chiffre3g
                    End If
                    mainfen1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        mainfen1.chiffre3.Text = chiffre3g
                        mainfen1.chiffre4.Text = chiffre1d
                    Else
                        mainfen1.chiffre3.Text = chiffre1d
                        mainfen1.chiffre4.Text = chiffre3g
                    End If
                    mainfen1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        mainfen1.chiffre3.Text = chiffre3g
                        mainfen1.chiffre4.Text = chiffre1d
                    Else
                        mainfen1.chiffre3.Text = chiffre1d
                        mainfen1.chiffre4.Text = chiffre3g
                    End If
                    mainfen1.signe2.Text = ":"
                End If
            End If
            ' The third pair appears only if a neighbour was found above. It pairs its bottom-edge
            ' value chiffre4b with chiffre1h, again with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    mainfen1.chiffre5.Text = chiffre4b
                    mainfen1.chiffre6.Text = chiffre1h
                    mainfen1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        mainfen1.chiffre5.Text = chiffre4b
                        mainfen1.chiffre6.Text = chiffre1h
                    Else
                        mainfen1.chiffre5.Text = chiffre1h
                        mainfen1.chiffre6.Text = chiffre4b
                    End If
                    mainfen1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        mainfen1.chiffre5.Text = chiffre4b
                        mainfen1.chiffre6.Text = chiffre1h
                    Else
                        mainfen1.chiffre5.Text = chiffre1h
                        mainfen1.chiffre6.Text = chiffre4b
                    End If
                    mainfen1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        mainfen1.chiffre5.Text = chiffre4b
                        mainfen1.chiffre6.Text = chiffre1h
                    Else
                        mainfen1.chiffre5.Text = chiffre1h
                        mainfen1.chiffre6.Text = chiffre4b
                    End If
                    mainfen1.signe3.Text = ":"
                End If
            End If
            ' If there is no right neighbour, slot 2 is blanked with "/" and its answer box is
            ' disabled, so only the present pairs can be answered.
            If trd1 = 0 Then
                mainfen1.chiffre3.Text = "/"
                mainfen1.chiffre4.Text = "/"
                mainfen1.resultat2.Text = "/"
                mainfen1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                mainfen1.chiffre5.Text = "/"
                mainfen1.chiffre6.Text = "/"
                mainfen1.resultat3.Text = "/"
                mainfen1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first pair is the sole pair. With at least
            ' one extra pair, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                mainfen1.total.Text = "/"
                mainfen1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, every operand shown gets the nombrechiffre multiplier
            ' label. Labels m3–m6 are written only for slots that hold real pairs.
            If chiffremultiple = 1 Then
                mainfen1.m1.Text = nombrechiffre & " x"
                mainfen1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    mainfen1.m3.Text = nombrechiffre & " x"
                    mainfen1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    mainfen1.m5.Text = nombrechiffre & " x"
                    mainfen1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 runs only when mode 1 did not snap. It tries to place this piece immediately to
        ' the left of a locked odd-numbered triangle, whose "g" edge then meets this piece's right
        ' edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the mirror of mode 1's tolerance: the target slot is 30
                                ' px left of the anchor. Example: anchor at Left 100, Top 200 and
                                ' drop at Left 78, Top 195 gives 78 − 70 = 8 and −5, so the piece
                                ' snaps to (70, 200).
                                If (triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10 And triangle61_6.Left - (ctrl.Left - 30) <= 10 And triangle61_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The same edge-code rule as in mode 1's right-neighbour check
                                    ' applies: a left edge accepts only codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_6.Top = ctrl.Top
                                        triangle61_6.Left = ctrl.Left - 30
                                        triangle61_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode and is never reset
                                        ' by this handler.
                                        gauche = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left

                                        ' The piece was not disabled yet, so only its position is
                                        ' restored.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next b
            Next a
            ' After a mode 2 snap, the handler checks for a locked piece exactly 30 px left of
            ' this one. Its "d" edge is paired with chiffre1g in slot 2.
            If trg2 = 1 Then
                'droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This uses exact grid equality, with the same reasoning as in
                                    ' mode 1.
                                    If (triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top) Then
                                        ' A right edge accepts any of codes 1–4, as in mode 1's
                                        ' anchor test.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next d
                Next c

            End If
            ' The upper-neighbour check is the same as in mode 1 and fills slot 3 from chiffre4b
            ' and chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next g
                Next f
            End If
            ' This is the same overlap guard as after mode 1. It is repeated here because the
            ' piece may just have moved to a new slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6") Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next i
            Next h
            ' The mode 2 window has slot 1 = anchor's left-edge value with chiffre1d, slot 2 =
            ' left neighbour with chiffre1g, and slot 3 = upper neighbour with chiffre1h.
            If trg2 = 1 Then
                Dim mainfen2 As New calculseul
                mainfen2.Show()
                ' The ordering rules per operation are identical to mode 1: keep the order for
                ' "+", larger value first for "-" and ":", random order for "x".
                If operation = 1 Then
                    mainfen2.chiffre1.Text = chiffre2g
                    mainfen2.chiffre2.Text = chiffre1d
                    mainfen2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        mainfen2.chiffre1.Text = chiffre2g
                        mainfen2.chiffre2.Text = chiffre1d
                    Else
                        mainfen2.chiffre1.Text = chiffre1d
                        mainfen2.chiffre2.Text = chiffre2g
                    End If
                    mainfen2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        mainfen2.chiffre1.Text = chiffre2g
                        mainfen2.chiffre2.Text = chiffre1d
                    Else
                        mainfen2.chiffre1.Text = chiffre1d
                        mainfen2.chiffre2.Text = chiffre2g
                    End If
                    mainfen2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        mainfen2.chiffre1.Text = chiffre2g
                        mainfen2.chiffre2.Text = chiffre1d
                    Else
                        mainfen2.chiffre1.Text = chiffre1d
                        mainfen2.chiffre2.Text = chiffre2g
                    End If
                    mainfen2.signe1.Text = ":"
                End If
                ' Slot 2 here is the left neighbour pair: chiffre3d from its right edge against
                ' this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        mainfen2.chiffre3.Text = chiffre3d
                        mainfen2.chiffre4.Text = chiffre1g
                        mainfen2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            mainfen2.chiffre3.Text = chiffre3d
                            mainfen2.chiffre4.Text = chiffre1g
                        Else
                            mainfen2.chiffre3.Text = chiffre1g
                            mainfen2.chiffre4.Text = chiffre3d
                        End If
                        mainfen2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            mainfen2.chiffre3.Text = chiffre3d
                            mainfen2.chiffre4.Text = chiffre1g
                        Else
                            mainfen2.chiffre3.Text = chiffre1g
                            mainfen2.chiffre4.Text = chiffre3d
                        End If
                        mainfen2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            mainfen2.chiffre3.Text = chiffre3d
                            mainfen2.chiffre4.Text = chiffre1g
                        Else
                            mainfen2.chiffre3.Text = chiffre1g
                            mainfen2.chiffre4.Text = chiffre3d
                        End If
                        mainfen2.signe2.Text = ":"
                    End If
                End If
                ' Slot 3 uses the same upper pair as mode 1. It reads chiffre4b, so it shares that
                ' field with mode 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        mainfen2.chiffre5.Text = chiffre4b
                        mainfen2.chiffre6.Text = chiffre1h
                        mainfen2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            mainfen2.chiffre5.Text = chiffre4b
                            mainfen2.chiffre6.Text = chiffre1h
                        Else
                            mainfen2.chiffre5.Text = chiffre1h
                            mainfen2.chiffre6.Text = chiffre4b
                        End If
                        mainfen2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            mainfen2.chiffre5.Text = chiffre4b
                            mainfen2.chiffre6.Text = chiffre1h
                        Else
                            mainfen2.chiffre5.Text = chiffre1h
                            mainfen2.chiffre6.Text = chiffre4b
                        End If
                        mainfen2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            mainfen2.chiffre5.Text = chiffre4b
                            mainfen2.chiffre6.Text = chiffre1h
                        Else
                            mainfen2.chiffre5.Text = chiffre1h
                            mainfen2.chiffre6.Text = chiffre4b
                        End If
                        mainfen2.signe3.Text = ":"

                    End If
                End If
                ' Absent pairs are blanked with "/" and their answer boxes disabled, exactly as in
                ' mode 1.
                If trd2 = 0 Then
                    mainfen2.chiffre3.Text = "/"
                    mainfen2.chiffre4.Text = "/"
                    mainfen2.resultat2.Text = "/"
                    mainfen2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    mainfen2.chiffre5.Text = "/"
                    mainfen2.chiffre6.Text = "/"
                    mainfen2.resultat3.Text = "/"
                    mainfen2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    mainfen2.total.Text = "/"
                    mainfen2.total.Enabled = False
                End If
                ' The multiplier labels are applied to slot 1 and to whichever extra slots are
                ' filled.
                If chiffremultiple = 1 Then
                    mainfen2.m1.Text = nombrechiffre & " x"
                    mainfen2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        mainfen2.m3.Text = nombrechiffre & " x"
                        mainfen2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        mainfen2.m5.Text = nombrechiffre & " x"
                        mainfen2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 is tried only when neither side attachment worked. It places this piece directly
        ' beneath a locked odd-numbered triangle, whose "b" edge meets this piece's top edge
        ' (chiffre1h).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target slot is 53 px below the anchor, with a ±10 px
                                ' tolerance on both axes. Example: anchor at Top 200, Left 100 and
                                ' drop at Top 258, Left 96 gives 258 − 200 − 53 = 5 and −4, so the
                                ' piece snaps to (100, 253).
                                If (triangle61_6.Top - ctrl.Top - 53 <= 10 And triangle61_6.Top - ctrl.Top - 53 >= -10 And triangle61_6.Left - ctrl.Left <= 10 And triangle61_6.Left - ctrl.Left >= -10) Then
                                    ' Only codes 3 and 4 let a bottom edge accept a piece beneath
                                    ' it, which matches the upper-neighbour rule of the other
                                    ' modes.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap aligns the piece exactly one row below the
                                        ' anchor so that the exact-equality side checks can match.
                                        triangle61_6.Top = ctrl.Top + 53
                                        triangle61_6.Left = ctrl.Left
                                        triangle61_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        ' Enabled is still True at this point, so only the
                                        ' position needs restoring.
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next


                Next b
            Next a
            'droite
            If trg3 = 1 Then
                ' In mode 3, slot 2 is the left neighbour: an exact match 30 px to the left, whose
                ' "d" edge is paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next d
                Next c
            End If

            'droite
            If trg3 = 1 Then
                ' In mode 3, slot 3 holds the right neighbour rather than an upper one. It is an
                ' exact match 30 px to the right, whose "g" edge gives chiffre4g and is paired
                ' with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle61_6.Left + 30 = ctrl3.Left And triangle61_6.Top = ctrl3.Top) Then
                                        ' A left edge accepts only codes 2 or 4, the same rule as
                                        ' the other right-neighbour checks.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' This final overlap guard for mode 3 rejects a slot already taken by a locked
            ' even-numbered triangle.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6") Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next i
            Next h
            ' The mode 3 window has slot 1 = anchor bottom edge with chiffre1h, slot 2 = left
            ' neighbour with chiffre1g, and slot 3 = right neighbour with chiffre1d.
            If trg3 = 1 Then
                Dim mainfen3 As New calculseul
                mainfen3.Show()
                ' The ordering rules match the other modes. The anchor's value chiffre2b comes
                ' first for "+", and the larger value comes first for "-" and ":".
                If operation = 1 Then
                    mainfen3.chiffre1.Text = chiffre2b
                    mainfen3.chiffre2.Text = chiffre1h
                    mainfen3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        mainfen3.chiffre1.Text = chiffre2b
                        mainfen3.chiffre2.Text = chiffre1h
                    Else
                        mainfen3.chiffre1.Text = chiffre1h
                        mainfen3.chiffre2.Text = chiffre2b
                    End If
                    mainfen3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        mainfen3.chiffre1.Text = chiffre2b
                        mainfen3.chiffre2.Text = chiffre1h
                    Else
                        mainfen3.chiffre1.Text = chiffre1h
                        mainfen3.chiffre2.Text = chiffre2b
                    End If
                    mainfen3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        mainfen3.chiffre1.Text = chiffre2b
                        mainfen3.chiffre2.Text = chiffre1h
                    Else
                        mainfen3.chiffre1.Text = chiffre1h
                        mainfen3.chiffre2.Text = chiffre2b
                    End If
                    mainfen3.signe1.Text = ":"

                End If

                ' This slot 2 pair has the same shape as in mode 2: the left neighbour's chiffre3d
                ' against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        mainfen3.chiffre3.Text = chiffre3d
                        mainfen3.chiffre4.Text = chiffre1g
                        mainfen3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            mainfen3.chiffre3.Text = chiffre3d
                            mainfen3.chiffre4.Text = chiffre1g
                        Else
                            mainfen3.chiffre3.Text = chiffre1g
                            mainfen3.chiffre4.Text = chiffre3d
                        End If
                        mainfen3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            mainfen3.chiffre3.Text = chiffre3d
                            mainfen3.chiffre4.Text = chiffre1g
                        Else
                            mainfen3.chiffre3.Text = chiffre1g
                            mainfen3.chiffre4.Text = chiffre3d
                        End If
                        mainfen3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            mainfen3.chiffre3.Text = chiffre3d
                            mainfen3.chiffre4.Text = chiffre1g
                        Else
                            mainfen3.chiffre3.Text = chiffre1g
                            mainfen3.chiffre4.Text = chiffre3d
                        End If
                        mainfen3.signe2.Text = ":"
                    End If
                End If
                ' Unlike modes 1 and 2, trh3 flags the right neighbour. Slot 3 therefore shows
                ' chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        mainfen3.chiffre5.Text = chiffre4g
                        mainfen3.chiffre6.Text = chiffre1d
                        mainfen3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            mainfen3.chiffre5.Text = chiffre4g
                            mainfen3.chiffre6.Text = chiffre1d
                        Else
                            mainfen3.chiffre5.Text = chiffre1d
                            mainfen3.chiffre6.Text = chiffre4g
                        End If
                        mainfen3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            mainfen3.chiffre5.Text = chiffre4g
                            mainfen3.chiffre6.Text = chiffre1d
                        Else
                            mainfen3.chiffre5.Text = chiffre1d
                            mainfen3.chiffre6.Text = chiffre4g
                        End If
                        mainfen3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            mainfen3.chiffre5.Text = chiffre4g
                            mainfen3.chiffre6.Text = chiffre1d
                        Else
                            mainfen3.chiffre5.Text = chiffre1d
                            mainfen3.chiffre6.Text = chiffre4g
                        End If
                        mainfen3.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours are blanked and disabled the same way as in the other modes.
                If trd3 = 0 Then
                    mainfen3.chiffre3.Text = "/"
                    mainfen3.chiffre4.Text = "/"
                    mainfen3.resultat2.Text = "/"
                    mainfen3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    mainfen3.chiffre5.Text = "/"
                    mainfen3.chiffre6.Text = "/"
                    mainfen3.resultat3.Text = "/"
                    mainfen3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    mainfen3.total.Text = "/"
                    mainfen3.total.Enabled = False
                End If
                ' The multiplier labels follow the same slot rules as in the other modes.
                If chiffremultiple = 1 Then
                    mainfen3.m1.Text = nombrechiffre & " x"
                    mainfen3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        mainfen3.m3.Text = nombrechiffre & " x"
                        mainfen3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        mainfen3.m5.Text = nombrechiffre & " x"
                        mainfen3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode snapped, and no rejection exited earlier, so the piece goes back onto
        ' triangle61_1's position. Its Enabled state was never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_6.Top = triangle61_1.Top
            triangle61_6.Left = triangle61_1.Left
        End If
        ' Exactly one trg flag can be 1, because each later mode runs only when the earlier ones
        ' failed. The counter therefore rises by one per successful drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
