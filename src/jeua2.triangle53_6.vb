' Handles the mouse being released over the piece triangle53_6 in Panel1. A right click swaps it
' for triangle53_1. A left release tries to snap it against a piece that is already placed, in up
' to three ways and in order: 30 px to the right of that piece, 30 px to its left, then 53 px
' below it. Each way accepts the drop only when couleur, read after couleur_triangle runs on the
' name in couleur1, is in an allowed set. The first way that snaps stores the anchor's number
' through chiffrage, checks the two other touching neighbours the same way, and rejects the drop
' if the spot is taken by another placed piece. A successful drop opens a calculseul form with one
' operation per touching edge, built from the shared operation, chiffremultiple and nombrechiffre
' fields, and adds one to compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle53_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_6.MouseUpEvent
        ' The right button swaps this piece for triangle53_1, and the method leaves without running
        ' the placement checks below.
        If e.button = 2 Then
            ' Every rejection below sends triangle53_6 back to triangle53_1's coordinates, so the
            ' two pieces share one resting spot.
            triangle53_6.Visible = False
            triangle53_1.Visible = True
            triangle53_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' runs the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags start at 0 on each release: trg, trd and trh with suffix 1, 2 or 3 belong
        ' to the first, second and third placement attempt. Which flags end at 1 decides which
        ' rows of the calculseul form are filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this piece's three edges; each is paired with the number
        ' read from the piece touching that edge. With operation 1, if chiffrage leaves chiffred
        ' at 3 for the anchor, the first row shows 3 + 1.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 1
        ' First attempt: find a placed piece with an odd suffix (triangle1_1 to triangle61_5) that
        ' this piece can sit just to the right of. Names that match no control are never found, so
        ' the range only has to cover the pieces that exist.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is matched by a linear pass over Panel1.Controls, so one
                ' attempt scans the panel 61 × 3 = 183 times.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is what marks a piece as placed. The height guard only
                        ' accepts drops at least one triangle height above socle1: with socle1.Top
                        ' 500 and triangle1_1.Height 53, Top must be under 447.
                        If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. couleur1 must be set
                            ' before couleur_triangle is called, because couleur is read right
                            ' after the call. The call is made for every placed piece, not only
                            ' for pieces near the drop.
                            couleur1 = "coul" & (Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around (ctrl.Top, ctrl.Left +
                            ' 30). Example: an anchor at Top 100, Left 200 and a drop at Top 104,
                            ' Left 236 give offsets 4 and 6, so the piece snaps to 100, 230. A
                            ' drop at Left 245 (offset 15) is ignored.
                            If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left + 30) <= 10 And triangle53_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d-tagged value accepts any couleur from 1 to 4; any
                                ' other value rejects the drop outright.
                                If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                    ' chiffre must hold the same coul name before chiffrage runs,
                                    ' and the result is then copied from chiffred, so the call and
                                    ' the copy must stay in this order.
                                    chiffre = "coul" & (Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap checks below use exact equality instead of a
                                    ' tolerance.
                                    triangle53_6.Top = ctrl.Top
                                    triangle53_6.Left = ctrl.Left + 30
                                    ' The scan is not left after a snap, so later anchors are
                                    ' still tested against the new, snapped position.
                                    triangle53_6.Enabled = False
                                    ' trg1 gates the two neighbour checks and the form below, and
                                    ' also stops the second and third attempts from running.
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle53_1's spot and
                                    ' the handler exits before any other attempt is tried; Enabled
                                    ' is not changed here.
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour check, done only after a snap: look for a placed odd-suffix piece
        ' exactly 30 px to the right and at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g-tagged value is looked up, and only
                                ' couleur 1 or 4 is accepted, a smaller set than for the anchor.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' This test uses exact equality: with this piece at Left 230, only
                                ' a placed piece at Left 260 with the same Top qualifies.
                                If triangle53_6.Left + 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the calculseul form,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap. The piece
                                        ' returns to triangle53_1's spot and is enabled again, so
                                        ' it no longer counts as placed; no form opens and the
                                        ' counter does not change.
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Check for a neighbour above: a placed odd-suffix piece at the same Left and exactly 53
        ' px higher.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                couleur_triangle()
                                ' For a piece at Top 153, the neighbour must sit at Top 100; 53 px
                                ' is the same row spacing the third attempt uses.
                                If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                    ' The b-tagged value of the piece above must be couleur 3 or
                                    ' 4.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12) & "b")
                                        chiffrage()
                                        ' chiffre4b feeds the third row, paired with chiffre1h,
                                        ' and trh1 decides whether that row is filled or blanked.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else 'sinon remet triangleqzqz_6 à sa place initiale
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        triangle53_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over even-suffix names (triangle1_2 to triangle61_6): landing exactly on
        ' another placed one cancels the drop. It runs whatever the result of the first attempt.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle53_6 is itself in this name range and was just disabled by
                            ' the snap, so without the name test it would always collide with
                            ' itself.
                            If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                triangle53_6.Enabled = True
                                triangle53_6.Top = triangle53_1.Top
                                triangle53_6.Left = triangle53_1.Left
                                triangle53_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful placement builds its own calculseul form. Show is non-modal, so the
        ' handler keeps running and fills the labels after the form appears.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation chooses the sign for all rows. Addition keeps the neighbour's number
            ' first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so 4 and 1 show as 4 - 1 whichever
                ' edge carries the 4. On a tie the Else branch is used, which gives the same text.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd is in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2; Rnd = 0.73 gives Int(2.46) = 2, which puts this piece's number first.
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
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this piece's chiffre1d under the same ordering rules for each
            ' operation.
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
                    ' Randomize reseeds from the system timer before each draw, so the order in
                    ' each row is picked on its own.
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
            ' The third row holds the piece above, pairing chiffre4b with chiffre1h.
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
            ' Rows without a neighbour get "/" in every box and their result box is disabled, so
            ' only the rows that exist can be answered.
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
            ' When only the first row exists, the total box is also marked "/" and disabled. It
            ' stays usable whenever row two or row three is present.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each present operand gets the prefix "nombrechiffre x".
            ' Rows marked "/" keep their m labels unchanged.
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
        ' Second attempt, run only when the first did not snap: the piece must sit just to the
        ' left of a placed anchor, at ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the anchor's g-tagged value is tested, and only
                                ' couleur 1 or 4 is accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 97,
                                ' Left 162 give offsets -3 and -8, so the piece snaps to 100, 170.
                                If (triangle53_6.Top - ctrl.Top <= 10 And triangle53_6.Top - ctrl.Top >= -10) And (triangle53_6.Left - (ctrl.Left - 30) <= 10 And triangle53_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        ' chiffre2g goes to the first row, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle53_6.Top = ctrl.Top
                                        triangle53_6.Left = ctrl.Left - 30
                                        triangle53_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; nothing else in
                                        ' this handler reads or resets it.
                                        gauche = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour check: a placed piece exactly 30 px further left whose d-tagged
            ' value is couleur 1 to 4. Its number, chiffre3d, pairs with chiffre1g in the second
            ' row.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' With the piece snapped to Left 170, only a placed piece at
                                    ' exactly Left 140 and the same Top counts.
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first attempt, a bad neighbour enables the
                                            ' piece again and returns it to triangle53_1's spot
                                            ' before any form opens.
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This check for a neighbour above uses the same offsets and accepted couleur values
            ' as the first attempt's, reuses chiffre4b, and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                    couleur_triangle()
                                    If triangle53_6.Top - 53 = ctrl3.Top And triangle53_6.Left = ctrl3.Left Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & "b")
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rule as after the first attempt, with the same exclusion of this
            ' piece's own name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second attempt: its rows are the anchor (chiffre2g with chiffre1d), the
            ' left neighbour (chiffre3d with chiffre1g) and the neighbour above (chiffre4b with
            ' chiffre1h).
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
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
                ' Absent rows are blanked with "/" exactly as for the first attempt.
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
        ' Third attempt, run only when neither side placement snapped: the piece must sit 53 px
        ' below a placed anchor, at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's b-tagged value is tested, and only couleur 3
                                ' or 4 is accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "b")
                                couleur_triangle()
                                ' The vertical offset subtracts the 53 px row height before the
                                ' ±10 test. Example: an anchor at Top 100, Left 200 and a drop at
                                ' Top 158, Left 195 give 158 - 100 - 53 = 5 and -5, so the piece
                                ' snaps to 153, 200.
                                If (triangle53_6.Top - ctrl.Top - 53 <= 10 And triangle53_6.Top - ctrl.Top - 53 >= -10) And (triangle53_6.Left - ctrl.Left <= 10 And triangle53_6.Left - ctrl.Left >= -10) Then
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        ' chiffre2b pairs with chiffre1h in the first row, and
                                        ' trg3 also keeps the final reset from moving the piece.
                                        chiffre2b = chiffreb
                                        triangle53_6.Top = ctrl.Top + 53
                                        triangle53_6.Left = ctrl.Left
                                        triangle53_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_6.Top = triangle53_1.Top
                                        triangle53_6.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour check, as in the second attempt; trd3 and chiffre3d fill the
            ' second row.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' With the piece at Left 200 after snapping below its anchor,
                                    ' the left neighbour must be at exactly Left 170.
                                    If triangle53_6.Left - 30 = ctrl2.Left And triangle53_6.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this attempt the third check looks right rather than up: a piece exactly 30 px to
            ' the right whose g-tagged value is couleur 1 or 4. Its number goes to chiffre4g and
            ' it sets trh3, so the third row of this form shows a side neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle53_6.Left + 30 = ctrl3.Left And triangle53_6.Top = ctrl3.Top Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12) & "g")
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_6.Top = triangle53_1.Top
                                            triangle53_6.Left = triangle53_1.Left
                                            triangle53_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs after both neighbour checks, so a placement whose neighbours
            ' all matched is still cancelled if the spot is taken.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_6.Top = ctrl4.Top And triangle53_6.Left = ctrl4.Left And ctrl4.Name <> "triangle53_6" Then
                                    triangle53_6.Enabled = True
                                    triangle53_6.Top = triangle53_1.Top
                                    triangle53_6.Left = triangle53_1.Left
                                    triangle53_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third attempt: its rows are the anchor (chiffre2b with chiffre1h), the
            ' left neighbour (chiffre3d with chiffre1g) and the right neighbour (chiffre4g with
            ' chiffre1d).
            If trg3 = 1 Then
                Dim calcul As New calculseul()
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
                ' The third row here uses chiffre4g and chiffre1d, the right-hand pairing, instead
                ' of the above-neighbour pairing used by the other two forms.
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
                ' Absent rows are blanked by the same rule as in the other two forms.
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
        ' The early exits above never reach this point, so the reset here only covers drops that
        ' came within no anchor's window, or that failed the height guard.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_6.Top = triangle53_1.Top
            triangle53_6.Left = triangle53_1.Left
        End If
        ' Only successful placements are counted; every early exit above, including a neighbour or
        ' overlap rejection, leaves compteurtriangle unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
