' Handles the release of the piece control triangle37_6 inside Panel1. It tries to snap the piece
' against pieces already placed there, and for each matched edge it opens an arithmetic exercise.
' A right click swaps the piece for triangle37_1. Otherwise three attachments are tried in order:
' to the right of a placed piece, to its left, then below it. Each attempt checks edge colours
' through couleur_triangle and edge numbers through chiffrage, both driven by the shared couleur1
' and chiffre strings. It then checks the two other neighbours, rejects overlaps, fills a
' calculseul form according to operation, and raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle37_6. Every rejection path puts the piece
    ''' at triangle37_1's current Top and Left instead of leaving it where it was dropped. The
    ''' handler ends at once with Exit Sub, so no form opens and the counter does not move.
    ''' </summary>
    Private Sub triangle37_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_6.MouseUpEvent
        ' Button 2 (right) skips every placement check. It hides this piece, shows triangle37_1 in
        ' its place and raises it above sibling controls, and leaves the counter untouched.
        If e.button = 2 Then
            triangle37_6.Visible = False
            triangle37_1.Visible = True
            triangle37_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; the placement checks below run for any button but
        ' the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are indexed by attempt: 1 = right of a placed piece, 2 = left of it, 3 =
        ' below it. trg marks the anchor match, trd the first extra neighbour and trh the second.
        ' They must start at zero because later blocks decide which attempt ran, and which form
        ' rows to fill, purely from these values.
        trg1 = 0

        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece. g pairs with the d edge of a piece on its left, d with
        ' the g edge of a piece on its right, and h with the b edge of a piece 53 px above it.
        ' They are always the second candidate operand of each row.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 4
        ' Attempt 1 scans names triangle1_1 to triangle61_5 with an odd second index only. Only
        ' disabled controls count as placed pieces. A candidate matches when this piece lies
        ' within 10 px, on both axes, of the spot 30 px to the right of that candidate.
        For a = 1 To 61
            ' Step 2 gives indices 1, 3 and 5, so this search considers 61 × 3 = 183 names.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name walks the whole Panel1.Controls collection, so the cost is 183 name
                ' probes times the control count. Names with no matching control simply produce no
                ' candidate.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is only considered while the piece sits above socle1 by at
                        ' least one triangle1_1 height. For example, with socle1.Top 500 and a
                        ' height of 50, only drops with Top below 450 qualify. A lower drop finds
                        ' nothing, and the piece ends up back at triangle37_1.
                        If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix, so triangle12_3
                            ' yields coul12_3d. couleur1 is set just before couleur_triangle and
                            ' couleur is read just after, so this order must be kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle
                            ' The window is ±10 px on each axis. With a candidate at Left 100, Top
                            ' 200, the target is Left 130. A drop at Left 137, Top 195 gives 7 and
                            ' -5, so it matches and snaps to 130, 200. A drop at Left 141 misses
                            ' by 11.
                            If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left + 30) <= 10 And triangle37_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge must show colour 1, or colour 4, which
                                ' every colour test in this handler accepts alongside its own
                                ' colour. A close candidate with any other colour rejects the
                                ' whole drop immediately.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same key through chiffre and its
                                    ' result is read from chiffred. That number is kept as
                                    ' chiffre2d, the first operand of row 1, paired with
                                    ' chiffre1g.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters. The neighbour and
                                    ' overlap checks that follow compare positions with plain
                                    ' equality, not with the ±10 window.
                                    triangle37_6.Top = ctrl.Top
                                    triangle37_6.Left = ctrl.Left + 30
                                    ' The scans here treat disabled controls as placed pieces, and
                                    ' this marks triangle37_6 the same way. That is why the
                                    ' overlap scans must exclude its own name.
                                    triangle37_6.Enabled = False

                                    ' The scan does not stop at this match. A later candidate
                                    ' inside the window with a wrong colour still rejects the
                                    ' drop, and a later valid one re-snaps the piece to itself and
                                    ' overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Wrong anchor colour: the piece goes back to triangle37_1's
                                    ' location and the handler ends with no flag set, no form
                                    ' opened and no count added.
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour for attempt 1: a placed piece exactly 30 px further right at the
        ' same Top. It must show colour 2 or 4 on its g edge, and its number becomes chiffre3g,
        ' paired later with chiffre1d. Having no such neighbour is allowed and just leaves trd1 at
        ' 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Equality, not a window, works here only because the piece was
                                ' snapped to exact coordinates above. For example, a piece snapped
                                ' to Left 130 looks for a neighbour at exactly Left 160.
                                If triangle37_6.Left + 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong colour undoes the
                                        ' whole placement. The piece moves back and is re-enabled,
                                        ' reversing the Enabled = False set when it snapped, so it
                                        ' no longer counts as placed.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Vertical neighbour for attempt 1: a placed piece exactly 53 px higher at the same Left.
        ' Its b edge must be colour 3 or 4, and its number chiffre4b pairs with chiffre1h in row
        ' 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' For example, a piece snapped at Top 253, Left 130 looks for a
                                ' placed piece at exactly Top 200, Left 130.
                                If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not attempt 1 snapped. A placed piece with an even second
        ' index (_2, _4, _6) at exactly this piece's coordinates sends it back and re-enables it.
        ' The name test excludes triangle37_6 itself, which is an even-index name and would always
        ' match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                triangle37_6.Enabled = True
                                triangle37_6.Top = triangle37_1.Top
                                triangle37_6.Left = triangle37_1.Left
                                triangle37_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful attempt 1 opens a new calculseul form with up to three rows: row 1 is
        ' chiffre2d with chiffre1g, row 2 chiffre3g with chiffre1d, and row 3 chiffre4b with
        ' chiffre1h. Every success path starts Timer2 and sets valide to "1" the same way.
        If trg1 = 1 Then
            Dim compr1 As New calculseul
            compr1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x, 4 gives :. For addition
            ' the neighbour's number always goes first, so chiffre2d 3 shows as 3 + 7.
            If operation = 1 Then
                compr1.chiffre1.Text = chiffre2d
                compr1.chiffre2.Text = chiffre1g
                compr1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. chiffre2d 3 against chiffre1g 7
                ' shows 7 - 3, and 9 against 7 shows 9 - 7. On a tie the else branch puts the
                ' piece's own number first.
                If chiffre2d > chiffre1g Then
                    compr1.chiffre1.Text = chiffre2d
                    compr1.chiffre2.Text = chiffre1g
                Else
                    compr1.chiffre1.Text = chiffre1g
                    compr1.chiffre2.Text = chiffre2d
                End If
                compr1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so Int(2 × Rnd() + 1) is 1 or 2. A value of 1 keeps the
                ' neighbour's number first and 2 swaps the pair. Randomize reseeds before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    compr1.chiffre1.Text = chiffre2d
                    compr1.chiffre2.Text = chiffre1g
                Else
                    compr1.chiffre1.Text = chiffre1g
                    compr1.chiffre2.Text = chiffre2d
                End If
                compr1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so 2 and 8 show as
                ' 8 : 2.
                If chiffre2d > chiffre1g Then
                    compr1.chiffre1.Text = chiffre2d
                    compr1.chiffre2.Text = chiffre1g
                Else
                    compr1.chiffre1.Text = chiffre1g
                    compr1.chiffre2.Text = chiffre2d
                End If
                compr1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. Otherwise it is blanked
            ' further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    compr1.chiffre3.Text = chiffre3g
                    compr1.chiffre4.Text = chiffre1d
                    compr1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        compr1.chiffre3.Text = chiffre3g
                        compr1.chiffre4.Text = chiffre1d
                    Else
                        compr1.chiffre3.Text = chiffre1d
                        compr1.chiffre4.Text = chiffre3g
                    End If
                    compr1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so rows 1 and 2 can come out in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compr1.chiffre3.Text = chiffre3g
                        compr1.chiffre4.Text = chiffre1d
                    Else
                        compr1.chiffre3.Text = chiffre1d
                        compr1.chiffre4.Text = chiffre3g
                    End If
                    compr1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        compr1.chiffre3.Text = chiffre3g
                        compr1.chiffre4.Text = chiffre1d
                    Else
                        compr1.chiffre3.Text = chiffre1d
                        compr1.chiffre4.Text = chiffre3g
                    End If
                    compr1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece above matched, pairing its b number with this
            ' piece's h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    compr1.chiffre5.Text = chiffre4b
                    compr1.chiffre6.Text = chiffre1h
                    compr1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        compr1.chiffre5.Text = chiffre4b
                        compr1.chiffre6.Text = chiffre1h
                    Else
                        compr1.chiffre5.Text = chiffre1h
                        compr1.chiffre6.Text = chiffre4b
                    End If
                    compr1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compr1.chiffre5.Text = chiffre4b
                        compr1.chiffre6.Text = chiffre1h
                    Else
                        compr1.chiffre5.Text = chiffre1h
                        compr1.chiffre6.Text = chiffre4b
                    End If
                    compr1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        compr1.chiffre5.Text = chiffre4b
                        compr1.chiffre6.Text = chiffre1h
                    Else
                        compr1.chiffre5.Text = chiffre1h
                        compr1.chiffre6.Text = chiffre4b
                    End If
                    compr1.signe3.Text = ":"
                End If
            End If
            ' A missing row shows "/" in both operands and in its result box, and that result box
            ' is disabled so it cannot be answered.
            If trd1 = 0 Then
                compr1.chiffre3.Text = "/"
                compr1.chiffre4.Text = "/"
                compr1.resultat2.Text = "/"
                compr1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                compr1.chiffre5.Text = "/"
                compr1.chiffre6.Text = "/"
                compr1.resultat3.Text = "/"
                compr1.resultat3.Enabled = False
            End If
            ' When neither extra row exists, the total box is also shown as "/" and disabled,
            ' leaving row 1 as the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                compr1.total.Text = "/"
                compr1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a label of nombrechiffre followed
            ' by " x". Rows 2 and 3 get labels only if they were filled, and blanked rows keep
            ' whatever labels the form already had.
            If chiffremultiple = 1 Then
                compr1.m1.Text = nombrechiffre & " x"
                compr1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    compr1.m3.Text = nombrechiffre & " x"
                    compr1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    compr1.m5.Text = nombrechiffre & " x"
                    compr1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 found no anchor. The piece is tested against the spot
        ' 30 px to the left of each placed piece, using that piece's g edge with colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle
                                ' With a candidate at Left 100 the target is Left 70. A drop at
                                ' Left 62, Top 204 gives -8 and 4, so it snaps to 70 and the
                                ' candidate's Top.
                                If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left - 30) <= 10 And triangle37_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The candidate's g number is the row 1 operand here, and
                                        ' it pairs with this piece's d number.
                                        chiffre2g = chiffreg
                                        triangle37_6.Top = ctrl.Top
                                        triangle37_6.Left = ctrl.Left - 30
                                        triangle37_6.Enabled = False

                                        trg2 = 1
                                        ' This is the only place the handler sets gauche, and it
                                        ' is not reset at the start like the tr flags.
                                        gauche = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For attempt 2 the side neighbour sits exactly 30 px further left. Its d edge must be
            ' colour 1 or 4, and chiffre3d pairs with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The vertical neighbour test is the same as in attempt 1 but records into trh2. It
            ' reuses chiffre4b, which is safe because only one attempt ever reaches its form.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as before. It runs whenever attempt 1 found no anchor, even if
            ' attempt 2 did not snap either.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows for attempt 2 are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The operator rules match attempt 1.
            If trg2 = 1 Then
                Dim compr2 As New calculseul
                compr2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    compr2.chiffre1.Text = chiffre2g
                    compr2.chiffre2.Text = chiffre1d
                    compr2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 9 and chiffre1d 1 give 9 - 1, while 0 against 1 gives
                    ' 1 - 0.
                    If chiffre2g > chiffre1d Then
                        compr2.chiffre1.Text = chiffre2g
                        compr2.chiffre2.Text = chiffre1d

                    Else
                        compr2.chiffre1.Text = chiffre1d
                        compr2.chiffre2.Text = chiffre2g

                    End If
                    compr2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is the same 1-or-2 coin toss as before; 1 keeps chiffre2g first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compr2.chiffre1.Text = chiffre2g
                        compr2.chiffre2.Text = chiffre1d
                    Else
                        compr2.chiffre1.Text = chiffre1d
                        compr2.chiffre2.Text = chiffre2g
                    End If
                    compr2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        compr2.chiffre1.Text = chiffre2g
                        compr2.chiffre2.Text = chiffre1d
                    Else
                        compr2.chiffre1.Text = chiffre1d
                        compr2.chiffre2.Text = chiffre2g
                    End If
                    compr2.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number with this piece's g number.
                If trd2 = 1 Then
                    If operation = 1 Then
                        compr2.chiffre3.Text = chiffre3d
                        compr2.chiffre4.Text = chiffre1g
                        compr2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            compr2.chiffre3.Text = chiffre3d
                            compr2.chiffre4.Text = chiffre1g
                        Else
                            compr2.chiffre3.Text = chiffre1g
                            compr2.chiffre4.Text = chiffre3d
                        End If
                        compr2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compr2.chiffre3.Text = chiffre3d
                            compr2.chiffre4.Text = chiffre1g
                        Else
                            compr2.chiffre3.Text = chiffre1g
                            compr2.chiffre4.Text = chiffre3d
                        End If
                        compr2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            compr2.chiffre3.Text = chiffre3d
                            compr2.chiffre4.Text = chiffre1g
                        Else
                            compr2.chiffre3.Text = chiffre1g
                            compr2.chiffre4.Text = chiffre3d
                        End If
                        compr2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 comes from the piece 53 px above, as in attempt 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        compr2.chiffre5.Text = chiffre4b
                        compr2.chiffre6.Text = chiffre1h
                        compr2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            compr2.chiffre5.Text = chiffre4b
                            compr2.chiffre6.Text = chiffre1h
                        Else
                            compr2.chiffre5.Text = chiffre1h
                            compr2.chiffre6.Text = chiffre4b
                        End If
                        compr2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compr2.chiffre5.Text = chiffre4b
                            compr2.chiffre6.Text = chiffre1h
                        Else
                            compr2.chiffre5.Text = chiffre1h
                            compr2.chiffre6.Text = chiffre4b
                        End If
                        compr2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            compr2.chiffre5.Text = chiffre4b
                            compr2.chiffre6.Text = chiffre1h
                        Else
                            compr2.chiffre5.Text = chiffre1h
                            compr2.chiffre6.Text = chiffre4b
                        End If
                        compr2.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same rules as attempt 1: a missing row shows "/" and has
                ' its result box disabled.
                If trd2 = 0 Then
                    compr2.chiffre3.Text = "/"
                    compr2.chiffre4.Text = "/"
                    compr2.resultat2.Text = "/"
                    compr2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    compr2.chiffre5.Text = "/"
                    compr2.chiffre6.Text = "/"
                    compr2.resultat3.Text = "/"
                    compr2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    compr2.total.Text = "/"
                    compr2.total.Enabled = False
                End If
                ' The multiplier labels appear only on rows that were actually filled.
                If chiffremultiple = 1 Then
                    compr2.m1.Text = nombrechiffre & " x"
                    compr2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        compr2.m3.Text = nombrechiffre & " x"
                        compr2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        compr2.m5.Text = nombrechiffre & " x"
                        compr2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        'le reste

        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when both side attachments failed. The piece is tested against
            ' the spot 53 px below each placed piece at the same Left. That piece's b edge must
            ' show colour 3 or 4, and its chiffre2b pairs with chiffre1h.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle
                                ' With a candidate at Top 200, Left 100, a drop at Top 258, Left
                                ' 95 gives 258 - 200 - 53 = 5 and -5. It therefore matches and
                                ' snaps to Top 253, Left 100.
                                If triangle37_6.Top - ctrl.Top - 53 <= 10 And triangle37_6.Top - ctrl.Top - 53 >= -10 And triangle37_6.Left - ctrl.Left <= 10 And triangle37_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle37_6.Top = ctrl.Top + 53
                                        triangle37_6.Left = ctrl.Left
                                        triangle37_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour 30 px to the left must show colour 1 or 4 on its d edge. Its
            ' chiffre3d pairs with chiffre1g, which fills row 2 for attempt 3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In attempt 3, row 3 comes from the neighbour 30 px to the right rather than from one
            ' above. Its g edge must show colour 2 or 4, and chiffre4g pairs with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle37_6.Left + 30 = ctrl3.Left And triangle37_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated so that a piece snapped below an anchor cannot sit on
            ' an even-indexed placed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows for attempt 3 are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d. Sign and ordering rules are unchanged.
            If trg3 = 1 Then
                Dim compr3 As New calculseul
                compr3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    compr3.chiffre1.Text = chiffre2b
                    compr3.chiffre2.Text = chiffre1h
                    compr3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 2 against chiffre1h 4 shows 4 - 2.
                    If chiffre2b > chiffre1h Then
                        compr3.chiffre1.Text = chiffre2b
                        compr3.chiffre2.Text = chiffre1h

                    Else
                        compr3.chiffre1.Text = chiffre1h
                        compr3.chiffre2.Text = chiffre2b

                    End If
                    compr3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compr3.chiffre1.Text = chiffre2b
                        compr3.chiffre2.Text = chiffre1h
                    Else
                        compr3.chiffre1.Text = chiffre1h
                        compr3.chiffre2.Text = chiffre2b
                    End If
                    compr3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        compr3.chiffre1.Text = chiffre2b
                        compr3.chiffre2.Text = chiffre1h
                    Else
                        compr3.chiffre1.Text = chiffre1h
                        compr3.chiffre2.Text = chiffre2b

                    End If
                    compr3.signe1.Text = ":"
                End If
                ' Row 2 here is the left-side pairing.
                If trd3 = 1 Then
                    If operation = 1 Then
                        compr3.chiffre3.Text = chiffre3d
                        compr3.chiffre4.Text = chiffre1g
                        compr3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            compr3.chiffre3.Text = chiffre3d
                            compr3.chiffre4.Text = chiffre1g

                        Else
                            compr3.chiffre3.Text = chiffre1g
                            compr3.chiffre4.Text = chiffre3d

                        End If
                        compr3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compr3.chiffre3.Text = chiffre3d
                            compr3.chiffre4.Text = chiffre1g
                        Else
                            compr3.chiffre3.Text = chiffre1g
                            compr3.chiffre4.Text = chiffre3d
                        End If
                        compr3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            compr3.chiffre3.Text = chiffre3d
                            compr3.chiffre4.Text = chiffre1g
                        Else
                            compr3.chiffre3.Text = chiffre1g
                            compr3.chiffre4.Text = chiffre3d
                        End If
                        compr3.signe2.Text = ":"

                    End If
                End If
                ' Row 3 here is the right-side pairing, so trh3 stands for a horizontal neighbour,
                ' unlike trh1 and trh2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        compr3.chiffre5.Text = chiffre4g
                        compr3.chiffre6.Text = chiffre1d
                        compr3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            compr3.chiffre5.Text = chiffre4g
                            compr3.chiffre6.Text = chiffre1d

                        Else
                            compr3.chiffre5.Text = chiffre1d
                            compr3.chiffre6.Text = chiffre4g

                        End If
                        compr3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compr3.chiffre5.Text = chiffre4g
                            compr3.chiffre6.Text = chiffre1d
                        Else
                            compr3.chiffre5.Text = chiffre1d
                            compr3.chiffre6.Text = chiffre4g
                        End If
                        compr3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            compr3.chiffre5.Text = chiffre4g
                            compr3.chiffre6.Text = chiffre1d
                        Else
                            compr3.chiffre5.Text = chiffre1d
                            compr3.chiffre6.Text = chiffre4g
                        End If
                        compr3.signe3.Text = ":"

                    End If
                End If
                ' Rows that did not match are blanked with "/" and their result boxes disabled, as
                ' in the other attempts.
                If trd3 = 0 Then
                    compr3.chiffre3.Text = "/"
                    compr3.chiffre4.Text = "/"
                    compr3.resultat2.Text = "/"
                    compr3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    compr3.chiffre5.Text = "/"
                    compr3.chiffre6.Text = "/"
                    compr3.resultat3.Text = "/"
                    compr3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    compr3.total.Text = "/"
                    compr3.total.Enabled = False
                End If
                ' The multiplier labels appear on the shown rows only.
                If chiffremultiple = 1 Then
                    compr3.m1.Text = nombrechiffre & " x"
                    compr3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        compr3.m3.Text = nombrechiffre & " x"
                        compr3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        compr3.m5.Text = nombrechiffre & " x"
                        compr3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped: the drop was too low, or not within 10 px of any valid spot. The
        ' piece returns to triangle37_1's position. Enabled is not changed here because no snap
        ' ever disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_6.Top = triangle37_1.Top
            triangle37_6.Left = triangle37_1.Left
        End If
        ' The counter rises by exactly one per accepted placement, whichever attempt succeeded.
        ' compteur then shows the new total, and every earlier Exit Sub leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
