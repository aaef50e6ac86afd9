Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle49_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_2.MouseUpEvent
        ' Right button shows triangle49_3 in place of this piece. The snapping code below does not
        ' run.
        If (e.button = 2) Then
            ' Hiding this piece and raising triangle49_3 swaps which control the player sees at
            ' this spot. No flags, counter or position are touched on this path.
            triangle49_2.Visible = False
            triangle49_3.Visible = True
            triangle49_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 still runs the
        ' whole snapping logic below, with _mouseDown left as it was.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' These shared flags record which joins succeeded in this release. trg1, trg2 and trg3
        ' mark the main snap of the right, left and below placements, and the trd* and trh* flags
        ' mark the two extra neighbours checked after each one. They must be reset here because
        ' every later block tests them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers. In every pairing below, chiffre1g meets a triangle on the
        ' piece's left, chiffre1d meets one on its right, and chiffre1h meets the triangle 53 px
        ' above it.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 2

        ' First placement: to the right of a placed triangle. The loops build every name from
        ' triangle1_1 to triangle61_5 with an odd suffix, 61 × 3 = 183 names, and walk all Panel1
        ' controls for each. A control counts as a candidate only if it is disabled and the
        ' piece's Top is above socle1.Top minus triangle1_1.Height. For example, with socle1.Top
        ' 500 and a height of 53, a piece at Top 450 is not snapped by any placement.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                        ' triangle12_3 gives couleur1 = "coul12_3d". couleur_triangle is called
                        ' with that name and its result is read from couleur. The lookup runs for
                        ' every placed candidate, even one far from the piece.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' The snap target is the candidate's Top and its Left + 30, with a
                        ' tolerance of ±10 px on each axis. For example, a candidate at Top 200,
                        ' Left 100 gives a target of (200, 130). A piece dropped at (205, 137)
                        ' differs by 5 and 7, so it snaps.
                        If triangle49_2.Top - ctrl.Top <= 10 And triangle49_2.Top - ctrl.Top >= -10 And triangle49_2.Left - (ctrl.Left + 30) <= 10 And triangle49_2.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only codes 1 or 4 on the candidate's d edge accept a piece on that
                            ' side. Any other code within range rejects at once, and Exit Sub also
                            ' skips the left and below placements.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage takes its input from chiffre, and for a d edge its
                                ' result is read from chiffred.
                                chiffrage()
                                chiffre2d = chiffred
                                triangle49_2.Top = ctrl.Top
                                triangle49_2.Left = ctrl.Left + 30
                                ' Disabling marks the piece as placed. The scans treat disabled
                                ' controls as placed pieces, and the neighbour checks below
                                ' compare exact coordinates with this snapped position.
                                triangle49_2.Enabled = False
                                trg1 = 1
                            Else
                                ' The piece has not been disabled yet on this path, so only its
                                ' position needs restoring.
                                triangle49_2.Top = triangle49_1.Top
                                triangle49_2.Left = triangle49_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour. After a snap the piece sits on the grid, so this check needs an
        ' exact match: same Top and Left equal to the piece's Left + 30. The neighbour's g edge
        ' must carry code 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If triangle49_2.Left + 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    ' Rejecting after the snap also re-enables the piece, so it is
                                    ' no longer treated as placed. Exit Sub then skips the
                                    ' calculseul form and the counter.
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour above: a placed triangle whose Top is exactly 53 px less than the piece's, at
        ' the same Left. Any code from 1 to 4 on its b edge is accepted, so only other codes
        ' reject.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            If triangle49_2.Top - 53 = ctrl3.Top And triangle49_2.Left = ctrl3.Left Then
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against disabled triangles with even suffixes (_2, _4, _6). That set
        ' includes triangle49_2 itself, which is disabled after a snap, so the name test keeps the
        ' piece from matching its own position. This check runs even when trg1 = 0, comparing the
        ' unsnapped drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then

                            ' An exact overlap sends the piece back to triangle49_1's position and
                            ' leaves it enabled. Exit Sub skips the left and below placements, the
                            ' form and the counter.
                            triangle49_2.Enabled = True
                            triangle49_2.Top = triangle49_1.Top
                            triangle49_2.Left = triangle49_1.Left
                            triangle49_2.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after every neighbour and overlap check has passed, so a rejected
        ' placement never opens one.
        If trg1 = 1 Then
            ' A new calculseul form is shown for each successful placement, and its labels are
            ' filled after Show.
            Dim calc As New calculseul
            calc.Show()
            ' operation selects the sign of each row: 1 "+", 2 "-", 3 "x", 4 ":". For any other
            ' value this block sets none of the row's labels.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that is greater by > goes first. For example,
                ' chiffre2d 5 and chiffre1g 8 give "8 - 5". Equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and mul = Int(2 * Rnd() + 1) is 1 or 2. Rnd
                ' 0.3 gives 1.6, so 1; Rnd 0.7 gives 2.4, so 2. This picks the operand order for
                ' multiplication at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, greater first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number with this piece's chiffre1d.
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
                    ' The operand order is drawn again, independently of the first row.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the number of the triangle above (chiffre4b) with this piece's
            ' chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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


            ' A row with no matching neighbour shows "/" in its numbers and result, and its result
            ' box is disabled, so only existing pairs can be answered.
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
            ' With neither extra neighbour, only the first row exists, so the total box is shown
            ' as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled number label gets the prefix nombrechiffre
            ' followed by " x". m1 and m2 are always set because the first row exists. m3 to m6
            ' are set only for rows that matched.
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

        ' Second placement: to the left of a placed triangle, tried only when the right-side snap
        ' did not happen. The candidate test and the height limit are the same as in the first
        ' placement.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Here the candidate's g edge is the one that touches, so the colour
                            ' name ends in "g".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The target is the candidate's Left - 30. For example, a candidate at
                            ' Left 100 gives a target of 70. A piece at Left 78 differs by 8, so
                            ' it snaps to 70.
                            If triangle49_2.Top - ctrl.Top <= 10 And triangle49_2.Top - ctrl.Top >= -10 And triangle49_2.Left - (ctrl.Left - 30) <= 10 And triangle49_2.Left - (ctrl.Left - 30) >= -10 Then
                                ' The g edge accepts only codes 3 or 4, the same rule the first
                                ' placement applies to its right-hand neighbour.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle49_2.Top = ctrl.Top
                                    triangle49_2.Left = ctrl.Left - 30
                                    triangle49_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only by this left-side placement. The
                                    ' right and below placements leave it unchanged.
                                    gauche = 1
                                Else
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour: a placed triangle exactly 30 px further left at the same Top.
            ' Its d edge must carry code 1 or 4, and its number goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        ' As in the first placement, a rejection after the snap
                                        ' re-enables the piece before returning it.
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The check above the piece matches the first placement's. It writes to the same
            ' chiffre4b field, which is safe because only one placement can succeed per release.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle49_2.Top - 53 = ctrl3.Top And triangle49_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap check runs after the left placement, so a left snap onto a disabled
            ' even-suffix triangle is undone here. When nothing snapped, it compares the original
            ' drop position again.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                triangle49_2.Enabled = True
                                triangle49_2.Top = triangle49_1.Top
                                triangle49_2.Left = triangle49_1.Left
                                triangle49_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the right-hand triangle's g number (chiffre2g) with this piece's
            ' chiffre1d, because the piece now sits on that triangle's left.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order for multiplication is chosen at random, as in the first
                    ' placement.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second row pairs the left-hand neighbour's d number (chiffre3d) with this
                ' piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the triangle above: chiffre4b against chiffre1h.
                If trh2 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Missing rows are blanked with "/" and their inputs disabled, as in the first
                ' placement.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' The multiple prefix applies only to rows that were filled.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement: below a placed triangle, tried only when neither side snap happened.
        ' The target Top is the candidate's Top + 53 at the same Left. For example, with a
        ' candidate at Top 200 and a piece at Top 258, 258 − 200 − 53 = 5, so the piece snaps to
        ' Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            If triangle49_2.Top - ctrl.Top - 53 <= 10 And triangle49_2.Top - ctrl.Top - 53 >= -10 And triangle49_2.Left - ctrl.Left <= 10 And triangle49_2.Left - ctrl.Left >= -10 Then
                                ' Any code from 1 to 4 on the candidate's b edge accepts the piece
                                ' below it.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle49_2.Top = ctrl.Top + 53
                                    triangle49_2.Left = ctrl.Left
                                    triangle49_2.Enabled = False
                                    trg3 = 1
                                Else
                                    ' The piece is not yet disabled here, so only its position is
                                    ' restored.
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the lower position: exactly 30 px further left at the same
            ' Top. Its d edge must carry code 1 or 4, and its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' In this placement the third check looks at the right-hand neighbour, not the
            ' triangle above, because the triangle above is the one the piece snapped to. Its g
            ' edge must carry code 3 or 4, and its number goes into chiffre4g with trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle49_2.Left + 30 = ctrl3.Left And triangle49_2.Top = ctrl3.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated for the below placement before any form is shown.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                triangle49_2.Enabled = True
                                triangle49_2.Top = triangle49_1.Top
                                triangle49_2.Left = triangle49_1.Left
                                triangle49_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row pairs the number of the triangle above (chiffre2b) with this piece's
            ' chiffre1h.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b

                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second row pairs the left-hand neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right-hand neighbour's chiffre4g with chiffre1d. This
                ' differs from the other two placements, where the third row uses chiffre4b and
                ' chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matched neighbour are blanked and disabled, as before.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' The multiple prefix marks the first row and each matched extra row.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement snapped, so the piece goes back to triangle49_1's position. Nothing
        ' disabled it in this handler, so its enabled state stays as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_2.Top = triangle49_1.Top
            triangle49_2.Left = triangle49_1.Left
        End If

        ' The counter rises only when the handler reaches this point after a snap. Every rejection
        ' or overlap path leaves through Exit Sub first, so a refused piece is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
