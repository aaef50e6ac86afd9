' Handles the mouse-up on a draggable triangle piece: a right click swaps it for triangle16_3, and
' a left or other release tries to snap it onto a piece already placed in Panel1. It tries three
' placements in turn: to the right of a target, to its left, then below it. A later placement is
' tried only when the earlier ones found no target. Each placement checks the two other edges
' against neighbouring placed pieces, and a colour mismatch or an overlap sends the piece back to
' triangle16_1's position. On success it opens a calculseul form that pairs this piece's edge
' numbers with each touching neighbour's number, then counts the placement.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle16_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_2.MouseUpEvent
        ' A right click hides this piece and brings triangle16_3 to the front. The rest of the
        ' handler does not run.
        If e.button = vbRightButton Then
            triangle16_2.Visible = False
            triangle16_3.Visible = True
            triangle16_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release ends the drag. Other buttons still run the placement logic but leave
        ' _mouseDown as it is.
        If e.button = vbLeftButton Then _mouseDown = False


        ' Flags for this drop, reset on every release. The digit selects the placement mode (1
        ' right of target, 2 left of it, 3 below it). trg marks the main attachment, trd the
        ' second neighbour and trh the third, and each one later decides whether a row of the
        ' calculation form is filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers: g for its left edge, d for its right edge and h for its
        ' top edge. Each one is paired with the touching edge of a neighbour when the calculation
        ' form is filled.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 2


        ' Mode 1 builds every name triangleA_B with A from 1 to 61 and B in 1, 3, 5. It then scans
        ' all Panel1 controls for that name, so only pieces with odd suffixes can act as targets.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as already placed. Snapping is also
                        ' refused unless the piece is high enough: with socle1.Top 500 and a piece
                        ' height of 53, the piece's Top must be below 447.
                        If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the suffix. For triangle16_1 this builds "coul16_1d", and
                            ' couleur_triangle is then called so that couleur holds the colour of
                            ' that target's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' A drop counts if it lands within 10 pixels of the slot just right of
                            ' the target. With the target at Left 100, Top 200, a drop at Left
                            ' 137, Top 195 gives offsets 7 and -5, so it snaps.
                            If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left + 30) <= 10 And triangle16_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour 1 or 4 is accepted on a right edge. Code 4 is accepted on
                                ' every edge in this handler, while g edges take 3 and b edges
                                ' take 2.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads the name in chiffre and leaves the target's
                                    ' right-edge number in chiffred, which is copied at once
                                    ' before later calls can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates. The neighbour and overlap
                                    ' checks below compare positions with plain equality, so they
                                    ' rely on this exact alignment.
                                    triangle16_2.Top = ctrl.Top
                                    triangle16_2.Left = ctrl.Left + 30

                                    ' Disabling the piece marks it as placed for every later scan,
                                    ' including the scans of other pieces' handlers that test
                                    ' Enabled = False.
                                    triangle16_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle16_1's
                                    ' spot and stops. The piece was never disabled here, so it
                                    ' stays draggable.
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' The second-edge check runs only once the piece has snapped, because it compares exact
        ' coordinates taken from the snapped position.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The neighbour must sit exactly 30 pixels to the right on the
                                ' same row. With the piece snapped at Left 130, that is a placed
                                ' piece at Left 160.
                                If triangle16_2.Left + 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                    ' The neighbour's left edge must carry colour 3 or 4 to match
                                    ' this piece's right edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' After a snap the piece was disabled, so a mismatch must
                                        ' re-enable it as well as move it back, or it would stay
                                        ' locked away from the board.
                                        triangle16_2.Top = triangle16_1.Top

                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third-edge check for mode 1, also run only after a snap.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Looks for a placed piece whose Top is exactly 53 pixels smaller
                                ' at the same Left, so directly above, and tests that piece's
                                ' bottom (b) edge.
                                If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                    ' Bottom edges accept colour 2 or 4. On a match, the number
                                    ' comes from chiffreb and is stored as chiffre4b for the third
                                    ' calculation row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top


                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard with the even-suffix names (_2, _4, _6). If any placed piece other than
        ' this one sits on exactly the same spot, the piece is re-enabled and sent back. This runs
        ' even when mode 1 found no target.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, which is also disabled
                            ' once snapped and would otherwise always match its own position.
                            If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                triangle16_2.Enabled = True
                                triangle16_2.Top = triangle16_1.Top
                                triangle16_2.Left = triangle16_1.Left
                                triangle16_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful mode 1 snap produces a calculation form.
        If trg1 = 1 Then
            ' A new calculseul form is created and shown on every successful drop, and its labels
            ' are filled after Show.
            Dim calcul As New calculseul
            calcul.Show()


            ' The value in operation picks the sign shown: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first. With chiffre2d 3 and chiffre1g 5,
                ' the Else branch shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This swaps the two factors at random.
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
                ' Division also puts the larger value first. With 8 and 2 that gives 8 : 2 rather
                ' than 2 : 8.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's left number (chiffre3g) with this piece's right
            ' number (chiffre1d), using the same per-operation ordering rules as row 1.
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

            ' Row 3 pairs the upper neighbour's bottom number (chiffre4b) with this piece's top
            ' number (chiffre1h).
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

            ' Rows with no matching neighbour show "/" and have their result field disabled, so
            ' only the touching edges can be answered.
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
            ' With neither extra neighbour there is nothing to add up, so the total field is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets a prefix label of nombrechiffre
            ' followed by " x". Rows 2 and 3 get it only if their neighbour exists.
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


        ' Mode 2 is tried only when mode 1 did not snap. It places the piece to the left of a
        ' target.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the target's left (g) edge colour is looked up, since
                                ' this piece's right side touches it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The snap slot is 30 pixels left of the target, with the same ±10
                                ' tolerance. A target at Left 100 accepts drops with Left from 60
                                ' to 80.
                                If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left - 30) <= 10 And triangle16_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The target's left number becomes row 1's first operand.
                                        chiffre2g = chiffreg
                                        triangle16_2.Top = ctrl.Top
                                        triangle16_2.Left = ctrl.Left - 30

                                        triangle16_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode, marking a left-side
                                        ' attachment for whatever code reads it.
                                        gauche = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' Second-edge check for mode 2. It tests the piece further to the left against this
            ' piece's left edge.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' After the snap the piece's Left is the target's Left minus
                                    ' 30. So Left - 30 points at a further piece: with the target
                                    ' at 100 and the piece at 70, this checks a placed piece at
                                    ' 40.
                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top

                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            ' Leaves with the piece re-enabled and back at
                                            ' triangle16_1's position, so no calculation form
                                            ' opens for this drop.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third-edge check for mode 2. It uses the same above-piece test as mode 1 and also
            ' writes chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top


                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in mode 1, run after the mode 2 checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                    triangle16_2.Enabled = True

                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 2 calculation form. Row 1 now pairs the target's left number (chiffre2g) with
            ' this piece's right number (chiffre1d).
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger value first for subtraction, as in mode 1.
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
                ' Row 2 in mode 2 pairs the far-left neighbour's right number (chiffre3d) with
                ' this piece's left number (chiffre1g).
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

                ' Row 3 reuses chiffre4b from the above-piece check, paired with chiffre1h.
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

                ' Missing neighbours blank out their rows exactly as in mode 1, but using the mode
                ' 2 flags.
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


                ' Multiplier labels for mode 2, filled only for the rows whose neighbours exist.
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

        ' Mode 3 runs only when both side placements failed. It hangs the piece below a target.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Looks up the target's bottom (b) edge colour, since this piece
                                ' sits beneath it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target slot is 53 pixels lower at the same Left, with ±10
                                ' tolerance. A target at Top 200 accepts drops with Top from 243
                                ' to 263.
                                If triangle16_2.Top - ctrl.Top - 53 <= 10 And triangle16_2.Top - ctrl.Top - 53 >= -10 And triangle16_2.Left - ctrl.Left <= 10 And triangle16_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps exactly one row below the target. This is the
                                        ' inverse of the Top - 53 check the side modes use to find
                                        ' an upper neighbour.
                                        triangle16_2.Top = ctrl.Top + 53
                                        triangle16_2.Left = ctrl.Left

                                        triangle16_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Second-edge check for mode 3. It looks 30 pixels to the left for a placed piece's
            ' right (d) edge.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top

                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third-edge check for mode 3. It looks 30 pixels to the right for a placed piece's
            ' left (g) edge instead of looking upward.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' The match rule is exact equality at Left + 30 on the same
                                    ' Top. With the piece at Left 100, this checks a neighbour at
                                    ' Left 130.
                                    If triangle16_2.Left + 30 = ctrl3.Left And triangle16_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' Stored in chiffre4g rather than chiffre4b, because
                                            ' this mode's third neighbour is a side piece.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top

                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the other modes, run after the mode 3 checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                    triangle16_2.Enabled = True
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Mode 3 calculation form. Row 1 pairs the target's bottom number (chiffre2b) with
            ' this piece's top number (chiffre1h).
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger value first for subtraction. With chiffre2b 7 and chiffre1h 2, the
                    ' form shows 7 - 2.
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
                ' Row 2 in mode 3 pairs the left neighbour's right number (chiffre3d) with this
                ' piece's left number (chiffre1g).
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

                ' Row 3 in mode 3 pairs the right neighbour's left number (chiffre4g) with this
                ' piece's right number (chiffre1d).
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

                ' Missing neighbours in mode 3 blank out their rows and disable their results.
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


                ' Multiplier labels for mode 3, following the same rule as the other modes.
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

        ' When no mode found a target, the piece returns to triangle16_1's position. Its Enabled
        ' state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_2.Top = triangle16_1.Top
            triangle16_2.Left = triangle16_1.Left

        End If

        ' Any successful snap counts one placed piece and shows the running total in the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
