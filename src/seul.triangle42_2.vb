' Handles the release of the triangle42_2 piece on Panel1: a right release swaps it for
' triangle42_3, and a left release tries to snap it beside or below a piece already placed. Placed
' pieces are recognised by Enabled = False. Each touching side of a neighbour is matched through a
' "coul" name built from the neighbour's control name, which is handed to couleur_triangle and
' chiffrage; the handler then reads their results from the shared couleur and chiffred, chiffreg
' and chiffreb fields. Three placements are tried in order: to the right of a neighbour, then to
' its left, then below it. Each is followed by checks of the other adjacent pieces and of the
' target slot being free. On success a new calculseul window is filled with up to three operations
' that pair the neighbours' values with this piece's own side values, and the placement counter
' goes up; on any mismatch the piece goes back to triangle42_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs when a mouse button is released over triangle42_2. Every rejection path moves the piece
    ''' to triangle42_1's Top and Left and leaves with Exit Sub, so neither the calculseul window
    ''' nor the counter update at the end is reached. A release that snaps nowhere reaches the end
    ''' and is also sent back there.
    ''' </summary>
    Private Sub triangle42_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_2.MouseUpEvent
        ' A right release swaps in triangle42_3. The handler leaves here, so the placement checks
        ' below do not run.
        If e.Button = 2 Then
            triangle42_2.Visible = False
            triangle42_3.Visible = True
            triangle42_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button (1) clears the drag flag. Any other button that reaches this point
        ' falls through to the placement logic with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' The nine tr* flags are not declared in this method, so they keep their values between
        ' calls; clearing them here means each release is judged only on this drop. The digit is
        ' the placement attempt (1 to 3), and trg, trd and trh record the first neighbour found
        ' and the two further checks of that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own side values. chiffre1g pairs with the value of the neighbour touching
        ' its left side, chiffre1d with the one on its right, and chiffre1h with the one above it.
        ' They become the second operands of the operations built below.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 3
        ' First attempt: place this piece immediately to the right of a placed piece. Only names
        ' ending _1, _3 or _5 for numbers 1 to 61 are candidate neighbours, and for each name
        ' every control of Panel1 is scanned.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds each candidate name as text, e.g. a = 12 and b = 3 gives "triangle12_3";
                ' a name with no matching control on Panel1 is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is already placed (disabled) and this
                        ' piece's Top is above socle1's top by more than triangle1_1's height;
                        ' lower drops never snap in this attempt.
                        If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the number suffix, so "triangle5_3" gives "coul5_3d". The d suffix
                            ' asks for the side of the left-hand neighbour that faces this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1; the colour test below reads
                            ' couleur after this call.
                            couleur_triangle()
                            ' Snap window of ±10 pixels on each axis around the slot 30 pixels
                            ' right of the candidate. Example: a candidate at Left 100, Top 200
                            ' and a drop at Left 125, Top 206 give 125 - 130 = -5 and 206 - 200 =
                            ' 6, both inside, so the piece snaps.
                            If triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10 And triangle42_2.Left - (ctrl.Left + 30) <= 10 And triangle42_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 1 and 4 are accepted on a neighbour's d side; any
                                ' other colour rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage gets the same coul name and leaves the neighbour's
                                    ' value in chiffred. It is kept in chiffre2d because later
                                    ' chiffrage calls reuse chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping sets exact coordinates, which the later
                                    ' equality-based neighbour and occupancy checks depend on.
                                    triangle42_2.Top = ctrl.Top
                                    triangle42_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state this
                                    ' handler looks for in other pieces; the later rejection paths
                                    ' set it back to enabled.
                                    triangle42_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the piece goes back to triangle42_1's
                                    ' position and no further check runs.
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check: a placed piece exactly 30 pixels to the right, at the same Top, must show
        ' colour 2 or 4 on its g side. If it does, its value goes to chiffre3g and the second
        ' operation row is used. An empty slot there is not an error; only a wrong colour rejects
        ' the drop.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed pieces count; an unplaced piece at that spot is ignored.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality, not a window, because both pieces sit on snapped
                                ' coordinates. Example: this piece at Left 130, Top 200 matches a
                                ' piece at Left 160, Top 200.
                                If triangle42_2.Left + 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undo the snap completely, including Enabled, because the
                                        ' piece was disabled when it snapped.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: a placed piece exactly 53 pixels higher at the same Left. Any colour from 1
        ' to 4 on its b side is accepted, so only a colour outside that range rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same full undo as for a wrong right-hand neighbour.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check, run whether or not this attempt snapped: a placed piece whose name ends
        ' _2, _4 or _6 at exactly this Top and Left means the slot is taken, so the drop is
        ' undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle42_2 itself fits the scanned name pattern (number 42, suffix
                            ' 2) and is disabled once snapped. It has to be excluded by name, or
                            ' it would always find itself in its own slot.
                            If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                triangle42_2.Enabled = True
                                triangle42_2.Top = triangle42_1.Top
                                triangle42_2.Left = triangle42_1.Left

                                triangle42_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful first attempt makes and shows a new calculseul instance each time. Row 1 is
        ' filled for the snapped neighbour, and rows 2 and 3 only when trd1 or trh1 found a
        ' neighbour.
        If trg1 = 1 Then
            Dim calcul_seul As New calculseul
            calcul_seul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". Each row pairs a neighbour's
            ' value with this piece's value for the side it touches.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d 4 and chiffre1g
                ' 7 give "7 - 4". Equal values take the Else branch, which shows the same pair
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize without an argument reseeds Rnd from the system timer each time it is
                ' called.
                Randomize()
                ' Rnd is in [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int gives 1 or 2 with equal
                ' chance. Example: Rnd 0.7 gives 2.4, Int gives 2, so this piece's value is shown
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. Example: 3 and 7 give
                ' "7 : 3".
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g value with this piece's chiffre1d, with the
            ' same ordering rule for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random number, so the operand orders
                    ' of different rows are independent.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" everywhere, and its result box is disabled so it
            ' takes no input.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If

            ' Same blanking for row 3 when no upper neighbour was found.
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing, so a single operation
            ' has no total; with two or three rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in use gets a label of nombrechiffre
            ' followed by " x"; for example, nombrechiffre 10 shows "10 x". Labels m3 to m6 follow
            ' the same row rules as the operands.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, only when the first did not snap: place the piece immediately to the
        ' left of a placed piece. Its Left must lie within ±10 of the candidate's Left - 30, and
        ' the candidate's g side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-and-high-enough condition as in the first attempt.
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100, Top 200 and a drop at Left 64,
                                ' Top 195 give 64 - 70 = -6 and -5, inside the window, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10 And triangle42_2.Left - (ctrl.Left - 30) <= 10 And triangle42_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colours 2 and 4 are accepted on a g side, mirroring 1 and 4
                                    ' on a d side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The value kept in chiffre2g pairs with this piece's
                                        ' chiffre1d in row 1.
                                        chiffre2g = chiffreg

                                        triangle42_2.Top = ctrl.Top
                                        triangle42_2.Left = ctrl.Left - 30
                                        triangle42_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        ' A mismatch here happens before the piece is disabled, so
                                        ' only its position is restored.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now left of its neighbour, the opposite neighbour is the one exactly
            ' 30 pixels further left. Its d side must be colour 1 or 4, and its value goes to
            ' chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_2.Left - 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same upper-neighbour check as in the first attempt. The value again lands in
            ' chiffre4b and pairs with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check, needed again because this attempt may have moved the piece to
            ' a new slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The self-exclusion by name is needed here for the same reason as
                                ' in the first attempt.
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left

                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Filling mirrors the first attempt with the operand sources swapped: chiffre2g
            ' against chiffre1d in row 1, and chiffre3d against chiffre1g in row 2.
            If trg2 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                ' Blanking depends only on this attempt's own trd2 and trh2, which the reset at
                ' the top keeps independent of earlier releases.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, only when neither horizontal attempt snapped: place the piece directly
        ' below a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The b suffix asks for the side of the upper piece that faces
                                ' this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Snap window of ±10 pixels around the slot 53 pixels below the
                                ' candidate. Example: a candidate at Top 200, Left 90 and a drop
                                ' at Top 258, Left 84 give 258 - 200 - 53 = 5 and -6, both inside,
                                ' so the piece snaps to Top 253, Left 90.
                                If triangle42_2.Top - ctrl.Top - 53 <= 10 And triangle42_2.Top - ctrl.Top - 53 >= -10 And triangle42_2.Left - ctrl.Left <= 10 And triangle42_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 is accepted on a b side, as in the
                                    ' vertical checks of the other attempts.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The piece is placed exactly 53 pixels under the
                                        ' candidate and on its Left, so the following Left ± 30
                                        ' equality checks line up with neighbours on the same row.
                                        triangle42_2.Top = ctrl.Top + 53
                                        triangle42_2.Left = ctrl.Left
                                        triangle42_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at exactly Left - 30: its d side must be colour 1 or 4, and its value
            ' goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_2.Left - 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour at exactly Left + 30: its g side must be colour 2 or 4, and its
            ' value goes to chiffre4g for row 3. In this attempt trh3 tracks this right-hand
            ' neighbour, not a piece above as trh1 and trh2 do.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_2.Left + 30 = ctrl3.Left And triangle42_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for the slot under the neighbour, with the same self-exclusion by
            ' name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left

                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows are filled from the upper neighbour (chiffre2b with chiffre1h), the left one
            ' (chiffre3d with chiffre1g) and the right one (chiffre4g with chiffre1d).
            If trg3 = 1 Then
                Dim calcul_seul As New calculseul
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2b
                    calcul_seul.chiffre2.Text = chiffre1h
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here is the right-hand pairing, not a vertical one.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4g
                        calcul_seul.chiffre6.Text = chiffre1d
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                ' Same "/" blanking as in the other attempts, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = nombrechiffre & " x"
                    calcul_seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = nombrechiffre & " x"
                        calcul_seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul.m5.Text = nombrechiffre & " x"
                        calcul_seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt snapped: the piece returns to triangle42_1's position and its Enabled state
        ' is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_2.Top = triangle42_1.Top
            triangle42_2.Left = triangle42_1.Left

        End If


        ' A set flag can only get here after a completed placement, because every rejection exits
        ' earlier. compteurtriangle counts placements made by this handler, and compteur shows the
        ' new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub

End Class
