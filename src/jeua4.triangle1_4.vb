' Handles a mouse release over the triangle1_4 tile on Panel1. It tries to snap the tile next to a
' piece already on the board, checks the tile's other edges against the neighbors there, and opens
' a calculseul window with one arithmetic row for each edge that matched. Placement is tried in a
' fixed order: right of a piece, then left of one, then below one, and each attempt runs only if
' the earlier ones found nothing. Pieces are found by building names of the form "triangle<a>_<b>"
' and scanning Panel1.Controls, and a disabled control counts as a placed piece. The
' couleur_triangle and chiffrage routines are driven through form fields: set couleur1 or chiffre,
' call the routine, then read couleur or chiffreg, chiffred or chiffreb.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle1_4. The nine flags trg1 to trh3 record which edge
    ''' matches this event found, and they decide which rows of the calculation window are filled.
    ''' Any Exit Sub below leaves no window open and the counter unchanged.
    ''' </summary>
    Private Sub triangle1_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_4.MouseUpEvent

        ' Right button hides this tile and shows triangle1_5 in its place. The rest of the handler
        ' does not run for triangle1_4.
        If e.button = 2 Then
            triangle1_4.Visible = False
            triangle1_5.Visible = True
            ' BringToFront moves triangle1_5 to the top of the z-order, so it is drawn above any
            ' overlapping control.
            triangle1_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Buttons other than left and right still go
        ' through the placement logic below, but they leave _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The match flags are fields rather than locals, so they are cleared here. Otherwise a
        ' match from an earlier release would fill rows or increase the counter for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this tile. Each one is paired with the neighbor's value on
        ' the matching edge when the calculation window is filled: chiffre1g with a right-side or
        ' lower neighbor's value, and so on below.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1h = 3
        ' First attempt: snap to the right of a placed piece. Only odd suffixes 1, 3 and 5 are
        ' generated, for rows 1 to 61. Every generated name costs a full scan of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece fixed on the board. The tile
                        ' must also sit more than one tile height above socle1's top. For example,
                        ' with socle1.Top 500 and a height of 53, Top must be below 447, so a tile
                        ' still resting near the socle is never snapped.
                        If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur is set for each disabled
                            ' candidate, but it is tested only if the position check below passes.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the point 30 to the
                            ' right of the piece. Example: a piece at Left 100, Top 200 and a tile
                            ' at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5, so the
                            ' tile snaps to Left 130, Top 200.
                            If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left + 30) <= 10 And triangle1_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a neighbor on this edge. Any other
                                ' value rejects the drop before any window is shown.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' The value is copied out of chiffred right after the call,
                                    ' because the next chiffrage call reuses that same field.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping sets the exact offset of 30. The later edge checks
                                    ' compare with exact equality, so they rely on this snap.
                                    triangle1_4.Top = ctrl.Top
                                    triangle1_4.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed. Later scans,
                                    ' including those run for other tiles, then treat it as a
                                    ' fixed piece.
                                    triangle1_4.Enabled = False
                                    trg1 = 1
                                Else

                                    ' Rejection sends the tile back to triangle1_1's position,
                                    ' which serves as the home spot for every rejection in this
                                    ' handler.
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next


        Next

        ' The tile is now snapped, so exact equality is used here. A piece whose Left is exactly
        ' 30 greater at the same Top is the other horizontal neighbor, and its "g" code must be 3
        ' or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle1_4.Left + 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The right-hand neighbor's value is kept as chiffre3g and
                                        ' becomes the first operand of row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A clash on a second edge undoes the placement. The tile
                                        ' returns home and is re-enabled so it can be dragged
                                        ' again.
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If

        ' Third edge check: a piece exactly 53 pixels higher at the same Left, whose "b" code must
        ' be 1 or 4. For example, a tile at Top 253 matches a piece at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If

        ' Overlap check over even suffixes 2, 4 and 6. If another placed tile already occupies
        ' exactly this spot, the placement is undone and the handler exits before any window
        ' opens. The name test skips triangle1_4 itself, which is disabled at this point after a
        ' snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                triangle1_4.Enabled = True
                                triangle1_4.Top = triangle1_1.Top
                                triangle1_4.Left = triangle1_1.Left
                                triangle1_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Opens a new non-modal calculseul window for this placement. Row 1 always pairs chiffre2d
        ' with chiffre1g. Rows 2 and 3 are filled only when trd1 or trh1 found the matching
        ' neighbor.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Each branch
            ' fills the two operand labels of the row and its sign label.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that wins the > comparison is placed first. For
                ' example, chiffre2d 3 and chiffre1g 6 show as 6 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Since Rnd returns a value in [0, 1), Int(2 * Rnd() + 1) is 1 or 2. For example,
                ' 0.3 gives 1.6, so 1, and 0.7 gives 2.4, so 2. This shows the multiplication
                ' operands in either order with about equal chance. Randomize reseeds from the
                ' system timer first.
                Randomize()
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
                ' Division orders its operands the same way as subtraction, with the larger one by
                ' > on the left.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbor's chiffre3g with this tile's chiffre1d. It uses
            ' the same sign and ordering rules as row 1.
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

            ' Row 3 pairs the upper neighbor's chiffre4b with chiffre1h, again under the same
            ' rules.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row whose neighbor was not found gets "/" in both operands and in its result box,
            ' and that result box is disabled.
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
            ' total is disabled only when both extra rows are absent, that is, when the window
            ' shows row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each operand of a filled row gets a label built from
            ' nombrechiffre. For example, 3 gives "3 x". Rows shown as "/" keep their m labels
            ' unchanged.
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



        ' Second attempt, made only when no right-side snap happened: snap to the left of a piece.
        ' The target point is Left - 30, with the same 10-pixel window and the same height limit.
        ' The piece's "g" code must be 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a piece at Left 100 gives a target Left of 70, so a
                                ' tile at Left 65 (difference -5) is accepted and snapped to 70.
                                If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left - 30) <= 10 And triangle1_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_4.Top = ctrl.Top
                                        triangle1_4.Left = ctrl.Left - 30
                                        triangle1_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next


            Next
            ' These checks mirror the right-side case. The other horizontal neighbor now lies
            ' exactly 30 to the left and must have "d" code 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The upper-neighbor test matches the one in the first attempt: a piece 53 higher at
            ' the same Left, with "b" code 1 or 4, whose value goes into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' This is the same overlap rejection as after the first attempt. Like that one, it
            ' runs whether or not the snap succeeded.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Rows for the left snap: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Sign, ordering,
            ' placeholder and multiplier rules match the right-side case.
            If trg2 = 1 Then
                Dim calcul As New calculseul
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Placeholder handling is the same as in the first attempt, driven by trd2 and
                ' trh2.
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
                ' Multiplier labels are set for row 1 and for each extra row that was found.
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

        ' Third attempt, made only when neither horizontal snap happened: hang the tile directly
        ' below a piece. For a piece at Top 200, tile Tops 243 to 263 are accepted when Left is
        ' within 10 of the piece's, and the tile snaps to Top 253. The piece's "b" code must be 1
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                If triangle1_4.Top - ctrl.Top - 53 <= 10 And triangle1_4.Top - ctrl.Top - 53 >= -10 And triangle1_4.Left - ctrl.Left <= 10 And triangle1_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_4.Top = ctrl.Top + 53
                                        triangle1_4.Left = ctrl.Left
                                        triangle1_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next


            Next
            ' Once the tile hangs below, the neighbor exactly 30 to the left must carry "d" code 2
            ' or 4. Its value fills row 2 through chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: a snapped tile at Left 130 matches a piece at Left
                                    ' 100 with the same Top.
                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The neighbor exactly 30 to the right must carry "g" code 3 or 4. Its value fills row
            ' 3 through chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle1_4.Left + 30 = ctrl3.Left And triangle1_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' This overlap rejection runs after the hanging attempt as well, with the same exit
            ' before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Rows for the hanging case: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Unfilled rows and the total box follow the same placeholder rules, driven by
                ' trd3 and trh3.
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

        ' No piece was in range for any attempt, so the tile returns to triangle1_1's position. It
        ' stays enabled because no attempt disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_4.Top = triangle1_1.Top
            triangle1_4.Left = triangle1_1.Left
        End If

        ' This point is reached only when no check exited early, so each accepted placement adds
        ' exactly one to compteurtriangle, and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
