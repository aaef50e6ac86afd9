' Handles the release of the draggable piece triangle22_2 on Panel1. It tries to snap the piece
' against a placed odd-numbered piece, checks the other neighbours that the snapped piece then
' touches, and opens a calculseul form with one arithmetic pair for each touching edge. Three
' placement cases are tried in a fixed order: a placed piece 30 px to its left, then 30 px to its
' right, then 53 px above. A later case runs only when no earlier case snapped. A colour mismatch,
' an exact overlap with a placed even-numbered piece, or no snap at all sends the piece back to
' triangle22_1's position, and only a completed snap raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each drop ends in one of two ways. Either an Exit Sub leaves after moving the piece back, or
    ''' the code falls through to the counter update at the end. The handler shares form-level state
    ''' with other code (the tr flags, the chiffre fields, couleur, operation, chiffremultiple,
    ''' nombrechiffre) and overwrites it here, so the order of the blocks below matters.
    ''' </summary>
    Private Sub triangle22_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_2.MouseUpEvent

        ' Button 2 hides this piece and shows triangle22_3 in its place. The snap checks below do
        ' not run for this piece after a right release.
        If e.button = 2 Then
            triangle22_2.Visible = False
            triangle22_3.Visible = True
            ' Bringing triangle22_3 to the front keeps the replacement piece drawn above any other
            ' Panel1 control at the same spot.
            triangle22_3.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. Any other button except 2 still runs all the
        ' snap logic below and leaves _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' The nine flags live at form level, so every release clears them first. The trg flags
        ' decide which placement case runs, and the trd and trh flags decide which rows of the
        ' calculation form get filled. Leftover values from a previous drop would open the wrong
        ' case or fill rows that no longer touch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed edge values of this piece, and each neighbour value found below is
        ' paired with one of them. chiffre1g pairs with a piece 30 px to the left, chiffre1d with
        ' one 30 px to the right, and chiffre1h with one 53 px above, whichever case finds it.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5


        ' First case. Look for a placed (disabled) piece named triangle<a>_<b>, where a runs up to
        ' 61 and b takes the odd values 1, 3 and 5. Because only odd suffixes are scanned, this
        ' piece, whose suffix is 2, is never compared with itself. Each candidate name is resolved
        ' by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is allowed only while this piece's top is above socle1's top by
                        ' more than one triangle1_1 height. A drop lower than that never snaps
                        ' here, and if no other case snaps it ends in the reset near the end of
                        ' the handler.
                        If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix, so triangle5_3 gives coul5_3d; the length 12 only caps
                            ' the copy. couleur is read after couleur_triangle runs with this name
                            ' in couleur1, and it is tested only when the position check passes.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a tolerance window of ±10 px on both axes around the spot 30
                            ' px right of the placed piece. Example: a placed piece at Top 100,
                            ' Left 200, and this piece released at Top 106, Left 222. The
                            ' differences are 6 and -8, both in range, so it snaps to Top 100,
                            ' Left 230.
                            If (triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10) And (triangle22_2.Left - (ctrl.Left + 30) <= 10 And triangle22_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' A "d" side accepts only couleur 1 or 4. Elsewhere in the
                                ' handler, "g" sides accept 3 or 4 and "b" sides accept 2 or 4, so
                                ' a value of 4 passes on every side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffred is read after chiffrage runs with chiffre set to
                                    ' the same name. chiffre2d keeps that value for the first row
                                    ' of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle22_2.Top = ctrl.Top
                                    triangle22_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is how every scan
                                    ' in this handler tells board pieces from loose ones. It also
                                    ' stops the piece from being picked up again.
                                    triangle22_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle22_1's
                                    ' position and nothing is counted. The scan is not left after
                                    ' a snap, so any later control in range is tested against the
                                    ' snapped coordinates.
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-neighbour check, run only after a first-case snap. Exact coordinates are compared
        ' here because the piece now sits at a position derived from a placed piece, not at the
        ' raw release point.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: with this piece snapped to Left 230, a placed piece at
                                ' Left 260 on the same Top touches it. That piece's "g" side is
                                ' used because it faces this piece.
                                If triangle22_2.Left + 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the piece was disabled
                                        ' when it snapped. Without this, the piece would sit back
                                        ' at its start position but could no longer be dragged.
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Upper-neighbour check. A placed piece exactly 53 px higher at the same Left touches
        ' through its "b" side, and its value goes to chiffre4b for the third row.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed even-numbered pieces. If one occupies exactly this piece's
        ' spot, the drop is undone. It runs before the form is opened, so an overlapping drop
        ' produces no calculation and no count. The name test keeps this piece, now disabled, from
        ' matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                triangle22_2.Enabled = True
                                triangle22_2.Top = triangle22_1.Top
                                triangle22_2.Left = triangle22_1.Left
                                triangle22_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created and shown for each successful first-case snap, and its
        ' fields are written after Show.
        If trg1 = 1 Then
            Dim calculseul3 As New calculseul
            calculseul3.Show()


            ' operation picks the sign. For 2 and 4 the larger value goes on the left: chiffre2d 3
            ' against chiffre1g 6 goes to the Else branch and reads 6 - 3. On a tie the Else
            ' branch puts chiffre1g first, which shows the same numbers.
            If operation = 1 Then
                calculseul3.chiffre1.Text = chiffre2d
                calculseul3.chiffre2.Text = chiffre1g
                calculseul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Example: 0.7 gives 2.4, then 2, which puts chiffre1g first. This makes the
                ' order of the factors random for multiplication.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = ":"
            End If

            ' Second row: the right neighbour's chiffre3g against chiffre1d, filled only when that
            ' neighbour matched. The same per-operation ordering rules apply as in the first row.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul3.chiffre3.Text = chiffre3g
                    calculseul3.chiffre4.Text = chiffre1d
                    calculseul3.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = ":"
                End If
            End If

            ' Third row: the upper neighbour's chiffre4b against chiffre1h, filled only when trh1
            ' was set by the upper-neighbour check.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculseul3.chiffre5.Text = chiffre4b
                    calculseul3.chiffre6.Text = chiffre1h
                    calculseul3.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If
                    calculseul3.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If

                    calculseul3.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If
                    calculseul3.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and its result, and its
            ' result box is disabled, so only edges that really touch ask for an answer.
            If trd1 = 0 Then
                calculseul3.chiffre3.Text = "/"
                calculseul3.chiffre4.Text = "/"
                calculseul3.resultat2.Text = "/"
                calculseul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul3.chiffre5.Text = "/"
                calculseul3.chiffre6.Text = "/"
                calculseul3.resultat3.Text = "/"
                calculseul3.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is disabled as well, since there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul3.total.Text = "/"
                calculseul3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in its two m
            ' labels. Rows left as "/" get no m text.
            If chiffremultiple = 1 Then
                calculseul3.m1.Text = nombrechiffre & " x"
                calculseul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul3.m3.Text = nombrechiffre & " x"
                    calculseul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul3.m5.Text = nombrechiffre & " x"
                    calculseul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second case, tried only when the first did not snap. It looks for a placed odd-numbered
        ' piece 30 px to the right that touches through its "g" side (couleur 3 or 4), using the
        ' same ±10 px window around ctrl.Left - 30. Example: a placed piece at Left 300, with a
        ' release at Left 275 (difference 5), snaps to Left 270.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10) And (triangle22_2.Left - (ctrl.Left - 30) <= 10 And triangle22_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_2.Top = ctrl.Top
                                        triangle22_2.Left = ctrl.Left - 30
                                        triangle22_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor piece to the right, the remaining side neighbour is 30 px to the
            ' left and touches through its "d" side (couleur 1 or 4). Its value fills chiffre3d
            ' for the second row.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Upper neighbour for the second case. The test, colour rule and target chiffre4b are
            ' the same as in the first case, but the flag is trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first case. It runs even when nothing snapped here; the
            ' piece then still sits at its release spot and is sent back only on an exact
            ' coordinate match with a placed even-numbered piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second case. The anchor's chiffre2g pairs with chiffre1d in row one,
            ' the left neighbour's chiffre3d with chiffre1g in row two, and chiffre4b with
            ' chiffre1h in row three.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()


                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' chiffre1d is 2, so any chiffre2g above 2 is written first. A chiffre2g of 1
                    ' gives the row 2 - 1.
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
                    ' Same draw as in the first case: the result is 1 or 2, and 2 writes chiffre1d
                    ' first.
                    mul = Int((2 * Rnd()) + 1)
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


                ' Row two exists only if the left neighbour matched, and the same ordering rules
                ' apply.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row three exists only if the upper neighbour matched.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows are blanked and disabled exactly as in the first case, using this
                ' case's trd2 and trh2 flags.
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

                ' The m labels for rows two and three are set only when those rows were filled.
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

        ' Third case, run only when neither side case snapped. It looks for a placed odd-numbered
        ' piece above whose "b" side (couleur 2 or 4) faces this piece, within ±10 px of ctrl.Top
        ' + 53 and ctrl.Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a placed piece at Top 100, Left 200, and a release at
                                ' Top 160, Left 195. 160 - 100 - 53 = 7 and -5 are both in range,
                                ' so the piece snaps to Top 153, Left 200.
                                If (triangle22_2.Top - ctrl.Top - 53 <= 10 And triangle22_2.Top - ctrl.Top - 53 >= -10) And (triangle22_2.Left - ctrl.Left <= 10 And triangle22_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle22_2.Top = ctrl.Top + 53
                                        triangle22_2.Left = ctrl.Left

                                        triangle22_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor above, both side neighbours are checked. The piece 30 px to the left
            ' touches through its "d" side and fills chiffre3d; the piece 30 px to the right
            ' touches through its "g" side and fills chiffre4g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' In this case the right neighbour sets trh3, so the third form row holds the right
            ' edge, not an upper edge as in the other two cases.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle22_2.Left + 30 = ctrl3.Left And triangle22_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left
                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Same exact-position overlap check against placed even-numbered pieces, run before
            ' any form is opened for this case.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third case. chiffre2b pairs with chiffre1h in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4g with chiffre1d in row three.
            If trg3 = 1 Then

                Dim calculseul1 As New calculseul
                calculseul1.Show()

                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Result 1 or 2 as in the first case; 1 keeps the anchor's chiffre2b first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If


                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If


                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled from the right neighbour's chiffre4g, paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If


                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled the same way, using trd3 and trh3.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' As in the other cases, only filled rows get the nombrechiffre labels.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No case snapped. This happens when the piece was released too low, too far from every
        ' placed odd-numbered piece, or with nothing placed. The piece goes back to triangle22_1's
        ' position, and it stays enabled because only the snap branches disable it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_2.Top = triangle22_1.Top
            triangle22_2.Left = triangle22_1.Left

        End If
        ' Reached only by drops that snapped and passed every colour and overlap check, since
        ' every failure leaves through Exit Sub. The placed-piece count shown in compteur rises by
        ' one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
