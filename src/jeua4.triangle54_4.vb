' Handles the mouse release of one draggable triangle tile and decides whether it can stay where
' it was dropped. The drop must line up with a tile already placed in Panel1, and the edges that
' touch must have compatible colour codes. When the tile fits, a calculseul form opens with up to
' three arithmetic exercises, each built from a pair of numbers on touching edges. The handler
' tries the tile beside a placed tile, then on the other side, then below one. It passes data to
' couleur_triangle and chiffrage only through form-level fields (couleur1/couleur,
' chiffre/chiffred/chiffreg/chiffreb), so each input field is set just before its call and each
' result is read right after. A rejected drop puts the tile back at triangle54_1's position. A
' successful drop leaves the tile disabled in place and adds one to the counter shown in compteur.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs up to three placement attempts, each gated on the earlier ones failing. trg1 is tried
    ''' first, trg2 only when trg1 stays 0, and trg3 only when both stay 0, so at most one
    ''' calculseul form opens per release. Within an attempt, trgN records the anchoring neighbour,
    ''' while trdN and trhN record the two further neighbours. Those flags decide which rows of the
    ''' form get real numbers and which are blanked with "/".
    ''' </summary>
    Private Sub triangle54_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_4.MouseUpEvent
        ' Each of these three forms belongs to one attempt. Only the form for the attempt that
        ' anchored is created and shown; the others stay Nothing.
        Dim calcul As calculseul
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul

        ' A right click hides this tile and brings triangle54_5 to the front. The placement checks
        ' below do not run after a right release.
        If e.button = 2 Then
            Me.triangle54_4.Visible = False
            Me.triangle54_5.Visible = True
            Me.triangle54_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A middle release leaves the flag as it was, but
        ' it still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release, so they describe only this drop. The
        ' attempt gates and the row choices further down rely on them starting at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's three edges. Each one is paired with a
        ' neighbour's edge number to make one exercise row; for example, in the first attempt
        ' chiffre1g is set against the left neighbour's chiffred.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 9

        ' First attempt: scan the odd-suffixed tiles (_1, _3 and _5 of triangle1 to triangle61)
        ' and try to snap this tile 30 to the right of one of them. Each generated name is
        ' compared with every control in Panel1, so a name with no matching control is silently
        ' skipped. The scan does not stop at a match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In (Me.Panel1.Controls)
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed tile. Snapping is only
                        ' considered while this tile's Top is less than socle1.Top minus one
                        ' triangle1_1 height. For example, with socle1.Top at 400 and a height of
                        ' 40, a Top of 355 may snap but 365 may not.
                        If ctrl.Enabled = False And Me.triangle54_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid starting at position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur_triangle is called right
                            ' after couleur1 is set, and its outcome is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The tolerance is 10 in each direction around the slot at (ctrl.Top,
                            ' ctrl.Left + 30). For example, a drop at Top 205, Left 138 next to a
                            ' tile at Top 200, Left 100 is off by 5 and 8, so it snaps to Top 200,
                            ' Left 130.
                            If Me.triangle54_4.Top - ctrl.Top <= 10 And Me.triangle54_4.Top - ctrl.Top >= -10 And _
                            Me.triangle54_4.Left - (ctrl.Left + 30) <= 10 And Me.triangle54_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 3 or 4 on the neighbour's d edge accept this tile.
                                ' Any other code inside the tolerance window rejects the drop
                                ' outright; it is not treated as a miss.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the chiffre field set just above, and its
                                    ' result comes back in chiffred. That value is kept in
                                    ' chiffre2d for row 1 of the exercise form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour and overlap checks use strict equality instead of
                                    ' a tolerance.
                                    Me.triangle54_4.Top = ctrl.Top
                                    Me.triangle54_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The disabled-control
                                    ' scans in this and other handlers rely on that marker.
                                    Me.triangle54_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatched edge sends the tile back to triangle54_1's
                                    ' position and ends the handler. No form opens and the counter
                                    ' stays unchanged.
                                    Me.triangle54_4.Top = Me.triangle54_1.Top
                                    Me.triangle54_4.Left = Me.triangle54_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile anchored, look for a placed odd-suffixed tile whose Left is exactly 30
        ' more than this tile's and whose Top is the same. That tile's g edge meets this tile's
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In (Me.Panel1.Controls)
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality is enough here because the first pass has just
                                ' snapped this tile onto a neighbour's exact coordinates.
                                If Me.triangle54_4.Left + 30 = ctrl2.Left And Me.triangle54_4.Top = ctrl2.Top Then
                                    ' Codes 1 to 4 are accepted on this edge. Any other code from
                                    ' couleur_triangle rejects the whole drop, even though the
                                    ' tile had already snapped.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This value is kept for row 2, where it is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored because the first pass disabled the
                                        ' tile when it snapped. Without this, the returned tile
                                        ' would still look placed to the disabled-control scans.
                                        Me.triangle54_4.Top = Me.triangle54_1.Top
                                        Me.triangle54_4.Left = Me.triangle54_1.Left
                                        Me.triangle54_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed odd-suffixed tile 53 above this one (its Top is 53 less, with the same
        ' Left). Its b edge meets chiffre1h, and only codes 1 or 4 accept.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In (Me.Panel1.Controls)
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If Me.triangle54_4.Top - 53 = ctrl3.Top And Me.triangle54_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' This value is kept for row 3, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        Me.triangle54_4.Top = Me.triangle54_1.Top
                                        Me.triangle54_4.Left = Me.triangle54_1.Left
                                        Me.triangle54_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-suffixed tiles (_2, _4, _6). If a placed one sits at exactly
        ' this Top and Left, the slot is taken, so the tile is re-enabled and sent back.
        ' triangle54_4 is excluded by name because after snapping it is itself a disabled
        ' even-suffixed tile at this position and would always collide with itself. This check
        ' runs whether or not the first attempt anchored.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In (Me.Panel1.Controls)
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If Me.triangle54_4.Top = ctrl4.Top And Me.triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
                                Me.triangle54_4.Enabled = True
                                Me.triangle54_4.Top = Me.triangle54_1.Top
                                Me.triangle54_4.Left = Me.triangle54_1.Left
                                Me.triangle54_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The exercise form is built only when this attempt anchored. Rows 2 and 3 are filled only
        ' when trd1 and trh1 found their neighbours.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation picks the exercise type: 1 to 4 write the signs +, -, x and :. When
            ' operation is outside 1 to 4, nothing is written to row 1.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text() = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. For example, chiffre2d 2 with chiffre1g
                ' 3 shows "3 - 2". Equal values fall to the Else branch, which shows the same pair
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text() = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns values from 0 up to
                ' but not including 1, Int(2 * Rnd() + 1) gives 1 or 2 with equal chance. This
                ' only decides which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text() = "x"
            ElseIf operation = 4 Then
                ' Division uses the same rule as subtraction: the larger value becomes the first
                ' operand.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text() = ":"
            End If
            ' Row 2 reuses the same ordering, random-order and sign rules as row 1, with the
            ' right-hand neighbour's number against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' chiffre3g is only written when trd1 becomes 1 in this release, so this row
                    ' never shows a number left over from an earlier drop.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text() = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text() = "-"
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
                    calcul.signe2.Text() = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text() = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h. trh1 being 1 guarantees
            ' that chiffre4b was set during this release.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text() = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text() = "-"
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
                    calcul.signe3.Text() = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text() = ":"
                End If
            End If
            ' Rows without a neighbour get "/" in both operands and the answer box, and the answer
            ' box is disabled. Only rows with real pairs then expect input.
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
            ' The total box is disabled only when neither extra row exists. With one or two extra
            ' rows, it stays available.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's two operands get a label of
            ' nombrechiffre followed by " x". m1 and m2 always belong to row 1, while m3 to m6 are
            ' set only for rows that were filled.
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
        ' Second attempt, reached only when the first did not anchor. It snaps this tile 30 to the
        ' left of a placed odd-suffixed tile (slot at ctrl.Left - 30), within 10 each way. It
        ' compares the neighbour's g edge with chiffre1d, and codes 1 to 4 accept.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Me.Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle54_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If Me.triangle54_4.Top - ctrl.Top <= 10 And Me.triangle54_4.Top - ctrl.Top >= -10 And _
                                Me.triangle54_4.Left - (ctrl.Left - 30) <= 10 And Me.triangle54_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This value becomes row 1's first number, set against
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        Me.triangle54_4.Top = ctrl.Top
                                        Me.triangle54_4.Left = ctrl.Left - 30
                                        Me.triangle54_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        Me.triangle54_4.Top = Me.triangle54_1.Top
                                        Me.triangle54_4.Left = Me.triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed odd-suffixed tile whose Left is exactly 30 less than this tile's.
            ' Its d edge meets chiffre1g and needs code 3 or 4; the number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Me.Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If Me.triangle54_4.Left - 30 = ctrl2.Left And Me.triangle54_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle54_4.Top = Me.triangle54_1.Top
                                            Me.triangle54_4.Left = Me.triangle54_1.Left
                                            Me.triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same upper-neighbour test as in the first attempt: a tile 53 above, b edge against
            ' chiffre1h, codes 1 or 4. It writes the shared chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Me.Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If Me.triangle54_4.Top - 53 = ctrl3.Top And Me.triangle54_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            Me.triangle54_4.Top = Me.triangle54_1.Top
                                            Me.triangle54_4.Left = Me.triangle54_1.Left
                                            Me.triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check against placed even-suffixed tiles, now at the position where the
            ' second attempt left the tile.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Me.Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle54_4.Top = ctrl4.Top And Me.triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
                                    Me.triangle54_4.Enabled = True
                                    Me.triangle54_4.Top = Me.triangle54_1.Top
                                    Me.triangle54_4.Left = Me.triangle54_1.Left
                                    Me.triangle54_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows for this attempt are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. They follow the same ordering, random-order and "/" rules
            ' as the calcul form.
            If trg2 = 1 Then
                calcul1 = New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text() = "+"
                ElseIf operation = 2 Then
                    ' As elsewhere, subtraction and division show the larger of the pair first.
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text() = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text() = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text() = ":"
                End If
                ' Row 2 here uses the left neighbour's d-edge number, so it is paired with
                ' chiffre1g rather than chiffre1d.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text() = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text() = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text() = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text() = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text() = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text() = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text() = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text() = ":"
                    End If
                End If
                ' As in the first attempt, missing rows are blanked, and the total box is disabled
                ' only when both extra rows are missing.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side attempt anchored. It snaps this tile
        ' directly below a placed odd-suffixed tile: 53 lower, same Left, within 10 each way. The
        ' neighbour's b edge meets chiffre1h and needs code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In (Me.Panel1.Controls)
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle54_4.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: a neighbour at Top 100, Left 200 gives a slot at Top
                                ' 153. A drop at Top 160, Left 195 is off by 7 and -5, so it snaps
                                ' to Top 153, Left 200.
                                If Me.triangle54_4.Top - ctrl.Top - 53 <= 10 And Me.triangle54_4.Top - ctrl.Top - 53 >= -10 And _
                                Me.triangle54_4.Left - ctrl.Left <= 10 And Me.triangle54_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile is placed 53 below the anchor at the anchor's
                                        ' Left, which is the exact reverse of the upper-neighbour
                                        ' test used by the other attempts.
                                        Me.triangle54_4.Top = ctrl.Top + 53
                                        Me.triangle54_4.Left = ctrl.Left
                                        Me.triangle54_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle54_4.Top = Me.triangle54_1.Top
                                        Me.triangle54_4.Left = Me.triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour check, the same as in the second attempt: d edge against chiffre1g,
            ' codes 3 or 4, stored in the shared chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In (Me.Panel1.Controls)
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If Me.triangle54_4.Left - 30 = ctrl2.Left And Me.triangle54_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle54_4.Top = Me.triangle54_1.Top
                                            Me.triangle54_4.Left = Me.triangle54_1.Left
                                            Me.triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-neighbour check, as in the first attempt: g edge against chiffre1d, codes 1 to
            ' 4. The number goes to chiffre4g, which only this attempt uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In (Me.Panel1.Controls)
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If Me.triangle54_4.Left + 30 = ctrl3.Left And Me.triangle54_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            Me.triangle54_4.Top = Me.triangle54_1.Top
                                            Me.triangle54_4.Left = Me.triangle54_1.Left
                                            Me.triangle54_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
           
            ' The overlap check runs a third time, at the below-placement position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In (Me.Panel1.Controls)
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle54_4.Top = ctrl4.Top And Me.triangle54_4.Left = ctrl4.Left And ctrl4.Name <> "triangle54_4" Then
                                    Me.triangle54_4.Enabled = True
                                    Me.triangle54_4.Top = Me.triangle54_1.Top
                                    Me.triangle54_4.Left = Me.triangle54_1.Left
                                    Me.triangle54_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the below placement are chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text() = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text() = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text() = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text() = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text() = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text() = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text() = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text() = ":"
                    End If
                End If
                ' Row 3 here comes from the right-hand neighbour found at Left + 30, not from a
                ' tile above, so it uses chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text() = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text() = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text() = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text() = ":"
                    End If
                End If
                ' Blanking works as in the other two forms: "/" in unused rows, and total disabled
                ' only if both extra rows are unused.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Reaching this line with all three flags at 0 means the drop matched no slot and no
        ' rejection ended the handler early. The tile goes back to triangle54_1's position and,
        ' never having been disabled, stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle54_4.Top = Me.triangle54_1.Top
            Me.triangle54_4.Left = Me.triangle54_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur.
        ' Rejected drops exit earlier and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
