' Handles the end of a drag of the tile triangle46_2 on Panel1, deciding whether it snaps beside
' or below an already placed tile, and then opening a calculseul form of arithmetic rows. Placed
' tiles are those whose Enabled is False. Three attachment modes are tried in turn: to the right
' of a tile, to the left of one, then below one. Only one mode can snap per drop, since each later
' mode runs only when the earlier ones set no flag. Once snapped, the other sides are checked for
' exact neighbours, and any side whose colour test fails sends the tile back to triangle46_1's
' position. The trg/trd/trh flags and chiffre fields carry results from the scans to the
' form-filling blocks and the counter at the end.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle46_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_2.MouseUpEvent
        ' The right button hides this tile and shows triangle46_3 in its place. The rest of the
        ' handler does not run afterwards.
        If e.button = 2 Then
            triangle46_2.Visible = False
            triangle46_3.Visible = True
            ' Bringing the replacement tile to the front keeps it drawn above any tiles it
            ' overlaps on the panel.
            triangle46_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag. Any other non-right button skips this line
        ' but still goes through the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag is reset at the start of each drop because these fields outlive the call and
        ' later blocks test them. trgN means mode N snapped the tile; trdN and trhN mean that mode
        ' found its second and third neighbour. A stale 1 would skip modes or fill rows with old
        ' numbers.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three values are the tile's own edge numbers. Each is paired in the form with the
        ' touching edge of a neighbour: 1g with a neighbour's d edge, 1d with a neighbour's g
        ' edge, and 1h with a b edge.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 2

        ' Mode 1 scans the names triangleA_B for A from 1 to 61 and B in 1, 3 and 5, which is 183
        ' names. Each name is matched against Panel1.Controls by Name, so only odd-numbered tiles
        ' can serve as the anchor here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count as anchors. The drop must also sit higher than
                        ' socle1's top minus one tile height; a drop lower than that is never
                        ' snapped by this mode and ends up sent home at the end.
                        If ctrl.Enabled = False And triangle46_2.Top < (socle1.Top - triangle1_1.height) Then
                            ' Mid from character 9 strips the eight letters of "triangle", and the
                            ' length of 12 takes whatever is left. For example, "triangle12_3"
                            ' gives "12_3", so couleur1 becomes "coul12_3d", the anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call because couleur, which is read
                            ' just after, is tested as its outcome.
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 pixels around the point 30
                            ' pixels right of the anchor. For example, an anchor at Left 100, Top
                            ' 200 with a drop at Left 137, Top 195 gives 137 - 130 = 7 and 195 -
                            ' 200 = -5. Both are within range, so the tile snaps to Left 130, Top
                            ' 200.
                            If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left + 30) <= 10 And triangle46_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 1 or 4 on the anchor's d edge allow the join.
                                ' Any other value rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the edge to read and must be set before
                                    ' chiffrage. chiffred is read just after as that edge's
                                    ' number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle46_2.Top = ctrl.Top
                                    triangle46_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The overlap scans
                                    ' below must then exclude it by name, since triangle46_2 has
                                    ' an even suffix and now matches their Enabled test.
                                    triangle46_2.Enabled = False
                                    ' trg1 = 1 enables the neighbour checks and the form for mode
                                    ' 1. It also stops modes 2 and 3, which run only when trg1 is
                                    ' 0.
                                    trg1 = 1
                                Else
                                    ' This rejection returns the tile to triangle46_1's spot and
                                    ' leaves Enabled as it is. The later rejections re-enable the
                                    ' tile because by then the snap has disabled it. Exiting here
                                    ' also skips the counter.
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The tile now sits exactly on the grid, so its right-hand neighbour must match exactly:
        ' 30 pixels further right at the same Top, with no tolerance window.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is the one that touches this tile's
                                ' d edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_2.Left + 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's g edge must have colour 2 or 4.
                                    ' Any other colour undoes the whole drop, even though the
                                    ' anchor join already passed.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes row 2 of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the tile, so it is re-enabled
                                        ' here so it can be dragged again. Exit Sub leaves trg1 at
                                        ' 1, but nothing reads it before the next drop resets it.
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the third side: an odd tile exactly 53 pixels higher at the same Left, compared
        ' through its b edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then
                                    ' On this edge any colour from 1 to 4 is accepted, and every
                                    ' other value rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared with mode 2, which writes it the
                                        ' same way. Only one mode runs per drop, so the two never
                                        ' mix.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check covers even-numbered tiles (suffixes 2, 4, 6). If a placed one sits at
        ' exactly this tile's Top and Left, the drop is undone. It runs even when trg1 is 0. In
        ' that case the tile has not been snapped, so an exact match is unlikely but still sends
        ' it home.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Without the name test, the tile would match itself once it is
                            ' disabled by a snap, and every successful drop would be undone.
                            If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                triangle46_2.Enabled = True
                                triangle46_2.Top = triangle46_1.Top
                                triangle46_2.Left = triangle46_1.Left
                                triangle46_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form gets one row per joined edge. Row 1 is always the anchor join, and rows 2 and 3
        ' appear only when trd1 and trh1 found neighbours.
        If trg1 = 1 Then
            ' A new calculseul form opens for each successful drop. Show does not block, so the
            ' labels are filled after the form is already visible.
            Dim calcultrg As New calculseul
            calcultrg.Show()
            ' The operation value selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any
            ' other value leaves the row's number and sign labels as the form set them.
            If operation = 1 Then
                calcultrg.chiffre1.Text = chiffre2d
                calcultrg.chiffre2.Text = chiffre1g
                calcultrg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first. For example, with
                ' chiffre2d = 5 and chiffre1g = 3 the row reads 5 - 3, not 3 - 5.
                If chiffre2d > chiffre1g Then
                    calcultrg.chiffre1.Text = chiffre2d
                    calcultrg.chiffre2.Text = chiffre1g
                Else
                    calcultrg.chiffre1.Text = chiffre1g
                    calcultrg.chiffre2.Text = chiffre2d
                End If
                calcultrg.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That picks either operand order for multiplication with equal chance.
                ' Randomize reseeds the generator first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcultrg.chiffre1.Text = chiffre2d
                    calcultrg.chiffre2.Text = chiffre1g
                Else
                    calcultrg.chiffre1.Text = chiffre1g
                    calcultrg.chiffre2.Text = chiffre2d
                End If
                calcultrg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcultrg.chiffre1.Text = chiffre2d
                    calcultrg.chiffre2.Text = chiffre1g
                Else
                    calcultrg.chiffre1.Text = chiffre1g
                    calcultrg.chiffre2.Text = chiffre2d
                End If
                calcultrg.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g number with the tile's own d number.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcultrg.chiffre3.Text = chiffre3g
                    calcultrg.chiffre4.Text = chiffre1d
                    calcultrg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcultrg.chiffre3.Text = chiffre3g
                        calcultrg.chiffre4.Text = chiffre1d
                    Else
                        calcultrg.chiffre3.Text = chiffre1d
                        calcultrg.chiffre4.Text = chiffre3g
                    End If
                    calcultrg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultrg.chiffre3.Text = chiffre3g
                        calcultrg.chiffre4.Text = chiffre1d
                    Else
                        calcultrg.chiffre3.Text = chiffre1d
                        calcultrg.chiffre4.Text = chiffre3g
                    End If
                    calcultrg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcultrg.chiffre3.Text = chiffre3g
                        calcultrg.chiffre4.Text = chiffre1d
                    Else
                        calcultrg.chiffre3.Text = chiffre1d
                        calcultrg.chiffre4.Text = chiffre3g
                    End If
                    calcultrg.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with the tile's own h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcultrg.chiffre5.Text = chiffre4b
                    calcultrg.chiffre6.Text = chiffre1h
                    calcultrg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcultrg.chiffre5.Text = chiffre4b
                        calcultrg.chiffre6.Text = chiffre1h
                    Else
                        calcultrg.chiffre5.Text = chiffre1h
                        calcultrg.chiffre6.Text = chiffre4b
                    End If
                    calcultrg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultrg.chiffre5.Text = chiffre4b
                        calcultrg.chiffre6.Text = chiffre1h
                    Else
                        calcultrg.chiffre5.Text = chiffre1h
                        calcultrg.chiffre6.Text = chiffre4b
                    End If
                    calcultrg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcultrg.chiffre5.Text = chiffre4b
                        calcultrg.chiffre6.Text = chiffre1h
                    Else
                        calcultrg.chiffre5.Text = chiffre1h
                        calcultrg.chiffre6.Text = chiffre4b
                    End If
                    calcultrg.signe3.Text = ":"
                End If
            End If
            ' When a row has no neighbour, its numbers and answer box are shown as "/", and the
            ' answer box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcultrg.chiffre3.Text = "/"
                calcultrg.chiffre4.Text = "/"
                calcultrg.resultat2.Text = "/"
                calcultrg.resultat2.enabled = False
            End If
            If trh1 = 0 Then
                calcultrg.chiffre5.Text = "/"
                calcultrg.chiffre6.Text = "/"
                calcultrg.resultat3.Text = "/"
                calcultrg.resultat3.enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole row, so a single join has no
            ' total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calcultrg.total.Text = "/"
                calcultrg.total.enabled = False
            End If
            ' When chiffremultiple is 1, each operand gets a multiplier prefix built from
            ' nombrechiffre. For example, 2 gives "2 x". Only rows that exist get these labels.
            If chiffremultiple = 1 Then
                calcultrg.m1.Text = nombrechiffre & " x"
                calcultrg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultrg.m3.Text = nombrechiffre & " x"
                    calcultrg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultrg.m5.Text = nombrechiffre & " x"
                    calcultrg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 mirrors mode 1 and runs only if mode 1 did not snap. It puts the tile 30 pixels
        ' left of an odd anchor, joined through the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_2.Top < (socle1.Top - triangle1_1.height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 200, Top 100 with a drop at Left
                                ' 165, Top 108 gives 165 - 170 = -5 and 108 - 100 = 8. Both are
                                ' within 10, so the tile snaps to Left 170, Top 100.
                                If triangle46_2.Top - ctrl.Top <= 10 And triangle46_2.Top - ctrl.Top >= -10 And triangle46_2.Left - (ctrl.Left - 30) <= 10 And triangle46_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge must have colour 2 or 4, the same rule
                                    ' that mode 1 applies to a right-hand neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_2.Top = ctrl.Top
                                        triangle46_2.Left = ctrl.Left - 30
                                        triangle46_2.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the left-side mode snapped. This
                                        ' handler never reads it back.
                                        gauche = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The anchor is now on the right, so the remaining side neighbour is checked exactly
            ' 30 pixels to the left, through its d edge. It must have colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with mode 3, which writes it the
                                            ' same way for its left-hand neighbour.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour check is the same as in mode 1. It also fills chiffre4b, with
            ' trh2 as its flag.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle46_2.Top - 53 = ctrl3.Top And triangle46_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check runs again, so a mode-2 snap onto a placed even tile is
            ' undone.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode-2 form pairs the anchor's g number with 1d, a left neighbour's d number
            ' with 1g, and the upper neighbour's b number with 1h.
            If trg2 = 1 Then
                Dim calcultrg As New calculseul
                calcultrg.Show()
                If operation = 1 Then
                    calcultrg.chiffre1.Text = chiffre2g
                    calcultrg.chiffre2.Text = chiffre1d
                    calcultrg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first order for subtraction, applied to the anchor join.
                    If chiffre2g > chiffre1d Then
                        calcultrg.chiffre1.Text = chiffre2g
                        calcultrg.chiffre2.Text = chiffre1d
                    Else
                        calcultrg.chiffre1.Text = chiffre1d
                        calcultrg.chiffre2.Text = chiffre2g
                    End If
                    calcultrg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultrg.chiffre1.Text = chiffre2g
                        calcultrg.chiffre2.Text = chiffre1d
                    Else
                        calcultrg.chiffre1.Text = chiffre1d
                        calcultrg.chiffre2.Text = chiffre2g
                    End If
                    calcultrg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultrg.chiffre1.Text = chiffre2g
                        calcultrg.chiffre2.Text = chiffre1d
                    Else
                        calcultrg.chiffre1.Text = chiffre1d
                        calcultrg.chiffre2.Text = chiffre2g
                    End If
                    calcultrg.signe1.Text = ":"
                End If
                ' Row 2 here holds the left-hand neighbour, the mirror of mode 1's right-hand one.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultrg.chiffre3.Text = chiffre3d
                        calcultrg.chiffre4.Text = chiffre1g
                        calcultrg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built exactly as in mode 1, from the upper neighbour's b edge and the
                ' tile's h number.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultrg.chiffre5.Text = chiffre4b
                        calcultrg.chiffre6.Text = chiffre1h
                        calcultrg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcultrg.chiffre5.Text = chiffre4b
                            calcultrg.chiffre6.Text = chiffre1h
                        Else
                            calcultrg.chiffre5.Text = chiffre1h
                            calcultrg.chiffre6.Text = chiffre4b
                        End If
                        calcultrg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultrg.chiffre5.Text = chiffre4b
                            calcultrg.chiffre6.Text = chiffre1h
                        Else
                            calcultrg.chiffre5.Text = chiffre1h
                            calcultrg.chiffre6.Text = chiffre4b
                        End If
                        calcultrg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcultrg.chiffre5.Text = chiffre4b
                            calcultrg.chiffre6.Text = chiffre1h
                        Else
                            calcultrg.chiffre5.Text = chiffre1h
                            calcultrg.chiffre6.Text = chiffre4b
                        End If
                        calcultrg.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" as in mode 1.
                If trd2 = 0 Then
                    calcultrg.chiffre3.Text = "/"
                    calcultrg.chiffre4.Text = "/"
                    calcultrg.resultat2.Text = "/"
                    calcultrg.resultat2.enabled = False
                End If
                If trh2 = 0 Then
                    calcultrg.chiffre5.Text = "/"
                    calcultrg.chiffre6.Text = "/"
                    calcultrg.resultat3.Text = "/"
                    calcultrg.resultat3.enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultrg.total.Text = "/"
                    calcultrg.total.enabled = False
                End If
                ' The multiplier labels are set as in mode 1 and only for rows that were found.
                If chiffremultiple = 1 Then
                    calcultrg.m1.Text = nombrechiffre & " x"
                    calcultrg.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultrg.m3.Text = nombrechiffre & " x"
                        calcultrg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultrg.m5.Text = nombrechiffre & " x"
                        calcultrg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode 3 runs only when neither side mode snapped. It puts the tile directly beneath an
        ' odd anchor, 53 pixels lower, joined through the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_2.Top < (socle1.Top - triangle1_1.height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, an anchor at Top 100, Left 200 with a drop at Top
                                ' 158, Left 195 gives 158 - 100 - 53 = 5 and 195 - 200 = -5. Both
                                ' are within 10, so the tile snaps to Top 153, Left 200.
                                If triangle46_2.Top - ctrl.Top - 53 <= 10 And triangle46_2.Top - ctrl.Top - 53 >= -10 And triangle46_2.Left - ctrl.Left <= 10 And triangle46_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 on the anchor's b edge allows the
                                    ' join.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The vertical step of 53 pixels matches the exact offset
                                        ' used for the upper neighbour in modes 1 and 2.
                                        triangle46_2.Top = ctrl.Top + 53
                                        triangle46_2.Left = ctrl.Left
                                        triangle46_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile hanging below its anchor, the left side is checked through the
            ' neighbour's d edge, with colour 1 or 4 required. The result goes to row 2 through
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_2.Left - 30 = ctrl2.Left And triangle46_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this mode the third check is the right-hand neighbour's g edge, which needs
            ' colour 2 or 4. trh3 therefore marks a side neighbour, and row 3 pairs chiffre4g with
            ' 1d rather than a b number with 1h.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_2.Left + 30 = ctrl3.Left And triangle46_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check applies to mode 3 as well.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_2.Top = ctrl4.Top And triangle46_2.Left = ctrl4.Left And ctrl4.Name <> "triangle46_2" Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The mode-3 form pairs the anchor's b number with 1h, the left neighbour's d number
            ' with 1g, and the right neighbour's g number with 1d.
            If trg3 = 1 Then
                Dim calcultrg As New calculseul
                calcultrg.Show()
                If operation = 1 Then
                    calcultrg.chiffre1.Text = chiffre2b
                    calcultrg.chiffre2.Text = chiffre1h
                    calcultrg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater-first order for subtraction on the anchor join.
                    If chiffre2b > chiffre1h Then
                        calcultrg.chiffre1.Text = chiffre2b
                        calcultrg.chiffre2.Text = chiffre1h
                    Else
                        calcultrg.chiffre1.Text = chiffre1h
                        calcultrg.chiffre2.Text = chiffre2b
                    End If
                    calcultrg.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcultrg.chiffre1.Text = chiffre2b
                        calcultrg.chiffre2.Text = chiffre1h
                    Else
                        calcultrg.chiffre1.Text = chiffre1h
                        calcultrg.chiffre2.Text = chiffre2b
                    End If
                    calcultrg.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcultrg.chiffre1.Text = chiffre2b
                        calcultrg.chiffre2.Text = chiffre1h
                    Else
                        calcultrg.chiffre1.Text = chiffre1h
                        calcultrg.chiffre2.Text = chiffre2b
                    End If
                    calcultrg.signe1.Text = ":"
                End If
                ' Row 2 pairs the left-hand neighbour's d number with the tile's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcultrg.chiffre3.Text = chiffre3d
                        calcultrg.chiffre4.Text = chiffre1g
                        calcultrg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultrg.chiffre3.Text = chiffre3d
                            calcultrg.chiffre4.Text = chiffre1g
                        Else
                            calcultrg.chiffre3.Text = chiffre1g
                            calcultrg.chiffre4.Text = chiffre3d
                        End If
                        calcultrg.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right-hand neighbour's g number with the tile's d number.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcultrg.chiffre5.Text = chiffre4g
                        calcultrg.chiffre6.Text = chiffre1d
                        calcultrg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcultrg.chiffre5.Text = chiffre4g
                            calcultrg.chiffre6.Text = chiffre1d
                        Else
                            calcultrg.chiffre5.Text = chiffre1d
                            calcultrg.chiffre6.Text = chiffre4g
                        End If
                        calcultrg.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcultrg.chiffre5.Text = chiffre4g
                            calcultrg.chiffre6.Text = chiffre1d
                        Else
                            calcultrg.chiffre5.Text = chiffre1d
                            calcultrg.chiffre6.Text = chiffre4g
                        End If
                        calcultrg.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcultrg.chiffre5.Text = chiffre4g
                            calcultrg.chiffre6.Text = chiffre1d
                        Else
                            calcultrg.chiffre5.Text = chiffre1d
                            calcultrg.chiffre6.Text = chiffre4g
                        End If
                        calcultrg.signe3.Text = ":"
                    End If
                End If
                ' Unfound neighbours are shown as "/" with disabled answer boxes, as in the other
                ' modes.
                If trd3 = 0 Then
                    calcultrg.chiffre3.Text = "/"
                    calcultrg.chiffre4.Text = "/"
                    calcultrg.resultat2.Text = "/"
                    calcultrg.resultat2.enabled = False
                End If
                If trh3 = 0 Then
                    calcultrg.chiffre5.Text = "/"
                    calcultrg.chiffre6.Text = "/"
                    calcultrg.resultat3.Text = "/"
                    calcultrg.resultat3.enabled = False
                End If
                ' The total is disabled only when neither side neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    calcultrg.total.Text = "/"
                    calcultrg.total.enabled = False
                End If
                ' Multiplier labels are set only for rows that exist.
                If chiffremultiple = 1 Then
                    calcultrg.m1.Text = nombrechiffre & " x"
                    calcultrg.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultrg.m3.Text = nombrechiffre & " x"
                        calcultrg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultrg.m5.Text = nombrechiffre & " x"
                        calcultrg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' If no mode snapped, the tile returns to triangle46_1's position. This covers drops too
        ' low for any mode and drops away from every placed tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_2.Top = triangle46_1.Top
            triangle46_2.Left = triangle46_1.Left
        End If

        ' The counter goes up by one per successful drop. Every rejection exits earlier, so a
        ' rejected drop never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
