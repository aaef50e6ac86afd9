' Handles the release of a dragged triangle piece on Panel1. It tries to snap the piece next to a
' triangle already placed there, checks the touching edges of any other placed neighbours, and
' then opens a calculseul form with one to three calculations built from the edge digits. Three
' placements are tried in order: to the right of a placed triangle, to its left, and below it.
' Each later try runs only when the earlier ones snapped nothing. The shared fields couleur1 and
' chiffre name an edge just before couleur_triangle and chiffrage are called, and couleur,
' chiffreg, chiffred and chiffreb are read right after those calls return.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The flags trg1, trg2 and trg3 record which placement snapped the piece (1 right, 2 left, 3
    ''' below). The trdN and trhN flags record the second and third neighbour edges found for that
    ''' placement, and the flags decide which rows of the calculation form are filled. A placed
    ''' triangle is recognised by Enabled = False, the same mark this piece gets when it snaps.
    ''' </summary>
    Private Sub triangle48_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_6.MouseUpEvent
        ' A right click swaps this piece for triangle48_1 and brings that one to the front. The snap
        ' logic below does not run for triangle48_6 afterwards.
        If e.button = 2 Then
            ' Only the visibility of the two pieces changes here. Elsewhere in this handler,
            ' triangle48_1's Top and Left serve as the position a rejected piece is moved back to.
            triangle48_6.Visible = False
            triangle48_1.Visible = True
            triangle48_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other non-right button still runs the snap
        ' logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release, so flags from an earlier drop cannot open a
        ' form or fill a row now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed digits on this piece's own edges. chiffre1g meets a neighbour's "d" edge
        ' on the left side, chiffre1d meets a "g" edge on the right side, and chiffre1h meets a
        ' "b" edge above.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 7
        ' First placement: the piece dropped to the right of a placed triangle. Only odd-numbered
        ' names (triangleA_1, _3 and _5 for A from 1 to 61, 183 names) are built, and each one is
        ' compared against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A candidate counts only if it is placed (Enabled = False) and the piece's
                    ' Top is above socle1.Top minus one triangle1_1 height. Drops lower than that
                    ' never snap in this loop.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the eight letters of "triangle". For example,
                        ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d", the edge
                        ' of that placed triangle that faces this piece.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur is read right after this call, with couleur1 set just before it,
                        ' so these three steps must stay together and in this order.
                        couleur_triangle()
                        ' The snap window allows 10 pixels either way around ctrl.Top and around
                        ' ctrl.Left + 30. Example: a candidate at Left 100, Top 50 and a drop at
                        ' Left 137, Top 45 give 137 - 130 = 7 and 45 - 50 = -5, so the piece snaps
                        ' to Left 130, Top 50. At Left 141 the gap is 11 and this candidate is
                        ' ignored.
                        If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And (triangle48_6.Left - (ctrl.Left + 30) <= 10 And triangle48_6.Left - (ctrl.Left + 30) >= -10) Then
                            ' Any couleur from 1 to 4 accepts this edge. Any other value rejects
                            ' the whole drop.
                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                'enregistrement du chiffre
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffre names the edge before chiffrage runs, and chiffred is
                                ' read right after, keeping that edge's digit in chiffre2d.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The snap aligns the piece exactly. The neighbour checks below
                                ' depend on this, because they compare positions with = and no
                                ' tolerance.
                                triangle48_6.Top = ctrl.Top
                                triangle48_6.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed. The scan keeps going
                                ' afterwards, so a later candidate is tested against the already
                                ' snapped position.
                                triangle48_6.Enabled = False
                                trg1 = 1
                            Else
                                ' On rejection the piece goes back to triangle48_1's position, and
                                ' the handler returns before any form opens or the counter
                                ' changes.
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Right-hand neighbour: a placed odd-numbered triangle exactly 30 pixels to the right at
        ' the same Top. Its "g" edge touches the edge carrying chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If triangle48_6.Left + 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                ' A "g" edge accepts only couleur 1 or 4, a narrower set than the
                                ' 1 to 4 accepted for a "d" edge.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre3g is later paired with chiffre1d in the second
                                    ' calculation row.
                                    chiffre3g = chiffreg

                                    trd1 = 1
                                Else
                                    ' On a mismatch the snap is undone: the piece goes back to
                                    ' triangle48_1's position and is enabled again, so it can be
                                    ' dragged afresh.
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' Upper neighbour: a placed odd-numbered triangle exactly 53 pixels higher at the same
        ' Left. Its "b" edge must have couleur 3 or 4, and its digit is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    ' chiffre4b feeds the third calculation row, opposite
                                    ' chiffre1h.
                                    chiffre4b = chiffreb

                                    trh1 = 1
                                Else
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap check: a placed even-numbered triangle (triangleH_2, _4 or _6) at exactly the
        ' same Top and Left means the slot is taken, so the piece is sent back and re-enabled. The
        ' name test skips triangle48_6 itself, which would otherwise match once it is snapped and
        ' disabled.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                            triangle48_6.Enabled = True
                            triangle48_6.Top = triangle48_1.Top
                            triangle48_6.Left = triangle48_1.Left
                            triangle48_6.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A successful first placement opens a form. Row one pairs chiffre2d, from the triangle on
        ' the left, with chiffre1g.
        If trg1 = 1 Then
            '***********************************
            '***********************************
            Dim form5 As calculseul
            ' Each successful drop creates its own form instance. The form is shown first, and its
            ' fields are filled afterwards.
            form5 = New calculseul
            form5.Show()
            ' Timer2 is started and valide is set to "1" whenever a calculation form opens, in all
            ' three placements.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Operation 1 adds with the neighbour's digit first. Operations 2 and 4 put the larger
            ' digit first, and operation 3 picks the order at random. Example: operation 2 with
            ' chiffre2d = 1 and chiffre1g = 2 fails the 1 > 2 test, so the form shows 2 - 1. Equal
            ' digits take the Else branch, which shows the same value either way.
            If operation = 1 Then
                form5.chiffre1.Text = chiffre2d
                form5.chiffre2.Text = chiffre1g
                form5.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. A result of 1 keeps the neighbour's digit first, and 2 puts the piece's
                ' own digit first.
                mul = Int(2 * (Rnd()) + 1)
                If mul = 1 Then
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Only the order of the
                ' two digits is decided here.
                If chiffre2d > chiffre1g Then
                    form5.chiffre1.Text = chiffre2d
                    form5.chiffre2.Text = chiffre1g
                Else
                    form5.chiffre1.Text = chiffre1g
                    form5.chiffre2.Text = chiffre2d
                End If
                form5.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbour was found. Otherwise it is
            ' blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    form5.chiffre3.Text = chiffre3g
                    form5.chiffre4.Text = chiffre1d
                    form5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * (Rnd()) + 1)
                    If mul = 1 Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form5.chiffre3.Text = chiffre3g
                        form5.chiffre4.Text = chiffre1d
                    Else
                        form5.chiffre3.Text = chiffre1d
                        form5.chiffre4.Text = chiffre3g
                    End If
                    form5.signe2.Text = ":"
                End If
            End If
            ' Row three likewise depends on the upper neighbour having been found.
            If trh1 = 1 Then
                If operation = 1 Then
                    form5.chiffre5.Text = chiffre4b
                    form5.chiffre6.Text = chiffre1h
                    form5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form5.chiffre5.Text = chiffre4b
                        form5.chiffre6.Text = chiffre1h
                    Else
                        form5.chiffre5.Text = chiffre1h
                        form5.chiffre6.Text = chiffre4b
                    End If
                    form5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * (Rnd()) + 1)
                    If mul = 1 Then
                        form5.chiffre5.Text = chiffre4b
                        form5.chiffre6.Text = chiffre1h
                    Else
                        form5.chiffre5.Text = chiffre1h
                        form5.chiffre6.Text = chiffre4b
                    End If
                    form5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form5.chiffre5.Text = chiffre4b
                        form5.chiffre6.Text = chiffre1h
                    Else
                        form5.chiffre5.Text = chiffre1h
                        form5.chiffre6.Text = chiffre4b
                    End If
                    form5.signe3.Text = ":"
                End If
            End If
            '********************************
            If trd1 = 0 Then
                ' A row without a neighbour shows "/" in both operands and in its result box. The
                ' result box is disabled, so it cannot take input.
                form5.chiffre3.Text = "/"
                form5.chiffre4.Text = "/"
                form5.resultat2.Text = "/"
                form5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form5.chiffre5.Text = "/"
                form5.chiffre6.Text = "/"
                form5.resultat3.Text = "/"
                form5.resultat3.Enabled = False
            End If
            ' The total box is blanked only when both extra rows are missing, that is, when the
            ' form holds a single calculation.
            If trd1 = 0 And trh1 = 0 Then
                form5.total.Text = "/"
                form5.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row gets prefix labels: m1 and m2 always, m3
            ' to m6 only for rows that have a neighbour. If nombrechiffre is 3, each of those
            ' labels reads "3 x".
            If chiffremultiple = 1 Then
                form5.m1.Text = nombrechiffre & " x"
                form5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form5.m3.Text = nombrechiffre & " x"
                    form5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form5.m5.Text = nombrechiffre & " x"
                    form5.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '***************************************
        If trg1 = 0 Then
            ' Second placement, tried only when the first snapped nothing: the piece dropped to
            ' the left of a placed triangle. It aims at ctrl.Left - 30 and meets that triangle's
            ' "g" edge.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The window is the same 10 pixels, now centred horizontally on
                            ' ctrl.Left - 30. Example: a candidate at Left 100 and a drop at Left
                            ' 75 give 75 - 70 = 5, so the piece snaps to Left 70.
                            If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left - 30) <= 10 And triangle48_6.Left - (ctrl.Left - 30) >= -10 Then
                                ' As with every "g" edge in this handler, only couleur 1 or 4 is
                                ' accepted.
                                If couleur = 1 Or couleur = 4 Then
                                    'enregistrement du chiffre
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle48_6.Top = ctrl.Top
                                    triangle48_6.Left = ctrl.Left - 30
                                    triangle48_6.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only by this left-side placement, and
                                    ' nothing in this handler resets it.
                                    gauche = 1
                                Else
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            '******************************
            '******************************
            '******************************
            If trg2 = 1 Then
                ' Neighbour on the far side: a placed triangle exactly 30 pixels to the left of
                ' the snapped piece. Its "d" edge is accepted for couleur 1 to 4, and its digit is
                ' paired with chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd2 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            '******************************
            '******************************
            '******************************
            If trg2 = 1 Then
                ' Upper neighbour, tested exactly as for the first placement. It writes the same
                ' chiffre4b field.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh2 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            '*******************************
            '*******************************
            For h = 1 To 61 Step 1
                ' Same overlap check as above. It runs even when trg2 stayed 0, so a piece resting
                ' exactly on a placed even-numbered triangle is still sent back.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                triangle48_6.Enabled = True
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                triangle48_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form for the left-side placement. Row one pairs chiffre2g, from the triangle on the
            ' right, with chiffre1d. Row two pairs chiffre3d with chiffre1g, and row three pairs
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim form6 As calculseul
                form6 = New calculseul
                form6.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    form6.chiffre1.Text = chiffre2g
                    form6.chiffre2.Text = chiffre1d
                    form6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * (Rnd()) + 1)
                    If mul = 1 Then
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form6.chiffre1.Text = chiffre2g
                        form6.chiffre2.Text = chiffre1d
                    Else
                        form6.chiffre1.Text = chiffre1d
                        form6.chiffre2.Text = chiffre2g
                    End If
                    form6.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        form6.chiffre3.Text = chiffre3d
                        form6.chiffre4.Text = chiffre1g
                        form6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * (Rnd()) + 1)
                        If mul = 1 Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form6.chiffre3.Text = chiffre3d
                            form6.chiffre4.Text = chiffre1g
                        Else
                            form6.chiffre3.Text = chiffre1g
                            form6.chiffre4.Text = chiffre3d
                        End If
                        form6.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        form6.chiffre5.Text = chiffre4b
                        form6.chiffre6.Text = chiffre1h
                        form6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            form6.chiffre5.Text = chiffre4b
                            form6.chiffre6.Text = chiffre1h
                        Else
                            form6.chiffre5.Text = chiffre1h
                            form6.chiffre6.Text = chiffre4b
                        End If
                        form6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * (Rnd()) + 1)
                        If mul = 1 Then
                            form6.chiffre5.Text = chiffre4b
                            form6.chiffre6.Text = chiffre1h
                        Else
                            form6.chiffre5.Text = chiffre1h
                            form6.chiffre6.Text = chiffre4b
                        End If
                        form6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            form6.chiffre5.Text = chiffre4b
                            form6.chiffre6.Text = chiffre1h
                        Else
                            form6.chiffre5.Text = chiffre1h
                            form6.chiffre6.Text = chiffre4b
                        End If
                        form6.signe3.Text = ":"
                    End If
                End If

                '********************************
                If trd2 = 0 Then
                    form6.chiffre3.Text = "/"
                    form6.chiffre4.Text = "/"
                    form6.resultat2.Text = "/"
                    form6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form6.chiffre5.Text = "/"
                    form6.chiffre6.Text = "/"
                    form6.resultat3.Text = "/"
                    form6.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form6.total.Text = "/"
                    form6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form6.m1.Text = nombrechiffre & " x"
                    form6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form6.m3.Text = nombrechiffre & " x"
                        form6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form6.m5.Text = nombrechiffre & " x"
                        form6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '*******************************************************
        '*******************************************************
        '**********************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement snapped: the piece dropped
            ' below a placed triangle, aiming 53 pixels under it at the same Left.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' triangle48_6.Top - ctrl.Top - 53 must lie between -10 and 10.
                            ' Example: a candidate at Top 40 and a drop at Top 100 give 100 - 40 -
                            ' 53 = 7, so the piece snaps to Top 93. Its Left must also be within
                            ' 10 pixels of ctrl.Left.
                            If triangle48_6.Top - ctrl.Top - 53 <= 10 And triangle48_6.Top - ctrl.Top - 53 >= -10 And (triangle48_6.Left - ctrl.Left <= 10 And triangle48_6.Left - ctrl.Left >= -10) Then
                                ' A "b" edge accepts couleur 3 or 4 only, the same set used for
                                ' upper neighbours.
                                If couleur = 3 Or couleur = 4 Then
                                    'enregistrement du chiffre
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    ' Placing the piece exactly 53 pixels lower keeps the later
                                    ' exact Left - 30 and Left + 30 neighbour tests valid.
                                    triangle48_6.Top = ctrl.Top + 53
                                    triangle48_6.Left = ctrl.Left
                                    triangle48_6.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            '******************************
            '******************************
            '******************************
            If trg3 = 1 Then
                ' Left-hand neighbour of the piece in its lower slot, found exactly 30 pixels to
                ' the left. Its "d" digit goes into chiffre3d, the same field the left-side
                ' placement uses.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred

                                        trd3 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            '******************************
            '******************************
            '******************************
            If trg3 = 1 Then
                ' Right-hand neighbour, found exactly 30 pixels to the right. Its "g" digit goes
                ' into chiffre4g and fills row three, because the piece's upper edge is already
                ' used by row one.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_6.Left + 30 = ctrl3.Left And triangle48_6.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg

                                        trh3 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap check, run after the neighbour tests of the lower placement.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                triangle48_6.Enabled = True
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                triangle48_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Form for the lower placement. Row one pairs chiffre2b with chiffre1h, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                '***********************************
                '***********************************
                Dim form7 As calculseul
                form7 = New calculseul
                form7.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    form7.chiffre1.Text = chiffre2b
                    form7.chiffre2.Text = chiffre1h
                    form7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        form7.chiffre1.Text = chiffre2b
                        form7.chiffre2.Text = chiffre1h
                    Else
                        form7.chiffre1.Text = chiffre1h
                        form7.chiffre2.Text = chiffre2b
                    End If
                    form7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * (Rnd()) + 1)
                    If mul = 1 Then
                        form7.chiffre1.Text = chiffre2b
                        form7.chiffre2.Text = chiffre1h
                    Else
                        form7.chiffre1.Text = chiffre1h
                        form7.chiffre2.Text = chiffre2b
                    End If
                    form7.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        form7.chiffre1.Text = chiffre2b
                        form7.chiffre2.Text = chiffre1h
                    Else
                        form7.chiffre1.Text = chiffre1h
                        form7.chiffre2.Text = chiffre2b
                    End If
                    form7.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        form7.chiffre3.Text = chiffre3d
                        form7.chiffre4.Text = chiffre1g
                        form7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form7.chiffre3.Text = chiffre3d
                            form7.chiffre4.Text = chiffre1g
                        Else
                            form7.chiffre3.Text = chiffre1g
                            form7.chiffre4.Text = chiffre3d
                        End If
                        form7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * (Rnd()) + 1)
                        If mul = 1 Then
                            form7.chiffre3.Text = chiffre3d
                            form7.chiffre4.Text = chiffre1g
                        Else
                            form7.chiffre3.Text = chiffre1g
                            form7.chiffre4.Text = chiffre3d
                        End If
                        form7.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form7.chiffre3.Text = chiffre3d
                            form7.chiffre4.Text = chiffre1g
                        Else
                            form7.chiffre3.Text = chiffre1g
                            form7.chiffre4.Text = chiffre3d
                        End If
                        form7.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form7.chiffre5.Text = chiffre4g
                        form7.chiffre6.Text = chiffre1d
                        form7.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            form7.chiffre5.Text = chiffre4g
                            form7.chiffre6.Text = chiffre1d
                        Else
                            form7.chiffre5.Text = chiffre1d
                            form7.chiffre6.Text = chiffre4g
                        End If
                        form7.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * (Rnd()) + 1)
                        If mul = 1 Then
                            form7.chiffre5.Text = chiffre4g
                            form7.chiffre6.Text = chiffre1d
                        Else
                            form7.chiffre5.Text = chiffre1d
                            form7.chiffre6.Text = chiffre4g
                        End If
                        form7.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            form7.chiffre5.Text = chiffre4g
                            form7.chiffre6.Text = chiffre1d
                        Else
                            form7.chiffre5.Text = chiffre1d
                            form7.chiffre6.Text = chiffre4g
                        End If
                        form7.signe3.Text = ":"
                    End If
                End If
                '********************************
                If trd3 = 0 Then
                    form7.chiffre3.Text = "/"
                    form7.chiffre4.Text = "/"
                    form7.resultat2.Text = "/"
                    form7.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form7.chiffre5.Text = "/"
                    form7.chiffre6.Text = "/"
                    form7.resultat3.Text = "/"
                    form7.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form7.total.Text = "/"
                    form7.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    form7.m1.Text = nombrechiffre & " x"
                    form7.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form7.m3.Text = nombrechiffre & " x"
                        form7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form7.m5.Text = nombrechiffre & " x"
                        form7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no placement snapped, the piece returns to triangle48_1's position without opening
        ' a form.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_6.Top = triangle48_1.Top
            triangle48_6.Left = triangle48_1.Left
        End If
        ' The counter goes up by one per successful drop. Only drops that passed every colour and
        ' overlap check reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
