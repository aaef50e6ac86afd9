' Handles releasing the mouse over the triangle54_2 tile in Panel1. A right click swaps the tile
' for triangle54_3. Any other release tries to attach the tile to a placed, disabled tile whose
' name runs from triangle1_1 to triangle61_5 with an odd suffix. Three attach modes are tried in
' order: 30 px to the right of a placed tile, 30 px to its left, or 53 px below it. Each mode
' first checks the facing edge's couleur, then looks for placed neighbors on the tile's other two
' sides under the same rule. A colour mismatch or an overlap with a placed even-suffix tile sends
' the tile back to triangle54_1's position and ends the handler. On success a new calculseul form
' shows one arithmetic row per matched edge, and compteurtriangle is increased.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle54_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_2.MouseUpEvent



        ' The button codes follow the ActiveX convention: 2 is the right button, 1 the left. A right
        ' click swaps this tile for triangle54_3, and the placement checks below do not run on
        ' triangle54_2.
        If e.button = 2 Then
            ' The Exit Sub below means a right click never clears _mouseDown, never opens a
            ' calculseul form and never changes compteurtriangle.
            triangle54_2.Visible = False
            triangle54_3.Visible = True
            triangle54_3.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button; any button code other than 1 or 2 still
        ' runs the placement logic with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These are shared fields, so they must be zeroed on every drop. trg1, trg2 and trg3
        ' record which attach mode succeeded, and the later branches test them. The d and h flags
        ' of each mode record whether a second and a third neighbor edge were matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three fixed edge values of triangle54_2. chiffre1g is paired with a neighbor's d
        ' edge, chiffre1d with a g edge and chiffre1h with a b edge in the calculseul rows.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 2


        ' Mode one builds 183 names (61 numbers times the suffixes 1, 3 and 5) and scans every
        ' Panel1 control for each one. A name with no control simply matches nothing.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' In this handler a disabled tile counts as placed. Attaching is also
                        ' refused unless this tile's Top is above socle1.Top minus the height of
                        ' triangle1_1.
                        If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) skips the eight characters of "triangle" and
                            ' keeps the remainder, which is always shorter than 12. For example,
                            ' "triangle12_3" gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate before the
                            ' distance test. Only the couleur read right after the call for the
                            ' tile that passes the test decides anything.
                            couleur_triangle()

                            ' This tests whether this tile lies within 10 px of the spot 30 px
                            ' right of ctrl. Example: ctrl at Top 100, Left 200 and this tile at
                            ' Top 105, Left 236 gives differences 5 and 236 - 230 = 6, so it snaps
                            ' to Top 100, Left 230.
                            If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left + 30) <= 10 And triangle54_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 on the candidate's d edge allows this tile
                                ' to sit on that side; any other value rejects the drop.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage is given the same d-edge string, and its result is
                                    ' taken from chiffred. That value becomes the left operand of
                                    ' the first calculseul row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap sets exact coordinates. The later neighbor and
                                    ' overlap checks depend on this because they compare positions
                                    ' with = rather than a tolerance.
                                    triangle54_2.Top = ctrl.Top
                                    triangle54_2.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed and stops it from being
                                    ' dragged again. The failure paths below must re-enable it.
                                    triangle54_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle54_1's
                                    ' position with no flag set and no counter change. Enabled is
                                    ' untouched because the snap has not happened yet.
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left

                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next

            Next

        Next

        ' Only after the snap does a second placed neighbor get sought. It must sit exactly 30 px
        ' to the right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The neighbor's g edge faces this tile; it is paired later with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle54_2.Left + 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                    ' Couleur 3 or 4 is accepted on this edge, the mirror of the 1
                                    ' or 4 rule used for d edges.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap and restores Enabled,
                                        ' which the first pass set to False. chiffre2d keeps its
                                        ' value, but no form opens.
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left

                                        triangle54_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
        End If

        ' A third neighbor is sought exactly 53 px above this tile in the same column. Its b edge
        ' is paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then

                                    ' Every couleur from 1 to 4 is accepted on a b edge. Any other
                                    ' value, such as 0, rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left

                                        triangle54_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        ' This checks for overlap with placed tiles whose suffix is 2, 4 or 6. The name test is
        ' required because triangle54_2 itself is in this set, is now disabled, and sits exactly
        ' at its own position.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then

                                ' The tile leaves the occupied spot and becomes draggable again.
                                ' The Exit Sub skips both the calculseul form and the counter.
                                triangle54_2.Enabled = True
                                triangle54_2.Top = triangle54_1.Top
                                triangle54_2.Left = triangle54_1.Left
                                triangle54_2.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next

            Next

        Next

        ' Reached only when mode one attached and no later check exited.
        If trg1 = 1 Then
            ' A new calculseul instance is created on every successful drop. Show is modeless, so
            ' the code goes on filling its fields after the form appears.
            Dim calcseul As New calculseul
            calcseul.Show()

            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the signs and operand boxes as calculseul creates them.
            If operation = 1 Then
                calcseul.chiffre1.Text = chiffre2d
                calcseul.chiffre2.Text = chiffre1g

                calcseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 4 and
                ' chiffre1g = 9 fails the test, so the row reads 9 - 4.
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If
                calcseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The operand order is random for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If

                calcseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcseul.chiffre1.Text = chiffre2d
                    calcseul.chiffre2.Text = chiffre1g
                Else
                    calcseul.chiffre1.Text = chiffre1g
                    calcseul.chiffre2.Text = chiffre2d
                End If

                calcseul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbor was matched. It pairs
            ' that neighbor's chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcseul.chiffre3.Text = chiffre3g
                    calcseul.chiffre4.Text = chiffre1d

                    calcseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If
                    calcseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If

                    calcseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcseul.chiffre3.Text = chiffre3g
                        calcseul.chiffre4.Text = chiffre1d
                    Else
                        calcseul.chiffre3.Text = chiffre1d
                        calcseul.chiffre4.Text = chiffre3g
                    End If

                    calcseul.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper neighbor's chiffre4b with chiffre1h and uses the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcseul.chiffre5.Text = chiffre4b
                    calcseul.chiffre6.Text = chiffre1h

                    calcseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcseul.chiffre5.Text = chiffre4b
                        calcseul.chiffre6.Text = chiffre1h
                    Else
                        calcseul.chiffre5.Text = chiffre1h
                        calcseul.chiffre6.Text = chiffre4b
                    End If
                    calcseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcseul.chiffre5.Text = chiffre4b
                        calcseul.chiffre6.Text = chiffre1h
                    Else
                        calcseul.chiffre5.Text = chiffre1h
                        calcseul.chiffre6.Text = chiffre4b
                    End If

                    calcseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcseul.chiffre5.Text = chiffre4b
                        calcseul.chiffre6.Text = chiffre1h
                    Else
                        calcseul.chiffre5.Text = chiffre1h
                        calcseul.chiffre6.Text = chiffre4b
                    End If

                    calcseul.signe3.Text = ":"
                End If
            End If

            ' A missing neighbor turns its row into "/" placeholders and disables its result box.
            If trd1 = 0 Then
                calcseul.chiffre3.Text = "/"
                calcseul.chiffre4.Text = "/"
                calcseul.resultat2.Text = "/"
                calcseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcseul.chiffre5.Text = "/"
                calcseul.chiffre6.Text = "/"
                calcseul.resultat3.Text = "/"
                calcseul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing. With one extra row
            ' it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcseul.total.Text = "/"
                calcseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x". Rows shown as "/" get no label.
            If chiffremultiple = 1 Then
                calcseul.m1.Text = nombrechiffre & " x"
                calcseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcseul.m3.Text = nombrechiffre & " x"
                    calcseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcseul.m5.Text = nombrechiffre & " x"
                    calcseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode two runs only when mode one attached nothing. It uses the same name scan, with this
        ' tile to the left of a placed tile.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's g edge faces this tile here, so couleur1 ends in
                                ' "g" instead of "d".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 px left of ctrl. Example: ctrl at Left 200
                                ' and this tile at Left 165 gives 165 - 170 = -5, within the ±10
                                ' tolerance, so it snaps to Left 170.
                                If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left - 30) <= 10 And triangle54_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle54_2.Top = ctrl.Top
                                        triangle54_2.Left = ctrl.Left - 30
                                        triangle54_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode; it is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        ' As in mode one, a mismatch before the snap only moves
                                        ' the tile back and leaves Enabled unchanged.
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' The second neighbor is sought exactly 30 px left of the snapped spot. Its d edge
            ' must have couleur 1 or 4, and the value stored in chiffre3d is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' This undoes the snap and re-enables the tile
                                            ' disabled a few steps earlier.
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left

                                            triangle54_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            ' The third neighbor lies 53 px above with a b edge. It uses the same shared chiffre4b
            ' field as mode one.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left

                                            triangle54_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' This overlap check repeats the one in mode one, against the snapped position.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then

                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If

                    Next

                Next
            Next

            ' This form is built only for mode two. Its first row pairs the attached tile's g
            ' value chiffre2g with this tile's chiffre1d.
            If trg2 = 1 Then
                Dim calcseul As New calculseul
                calcseul.Show()

                If operation = 1 Then
                    calcseul.chiffre1.Text = chiffre2g
                    calcseul.chiffre2.Text = chiffre1d

                    calcseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first. Example: chiffre2g = 7 against
                    ' chiffre1d = 3 reads 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If

                    calcseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If

                    calcseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcseul.chiffre1.Text = chiffre2g
                        calcseul.chiffre2.Text = chiffre1d
                    Else
                        calcseul.chiffre1.Text = chiffre1d
                        calcseul.chiffre2.Text = chiffre2g
                    End If

                    calcseul.signe1.Text = ":"
                End If

                ' The second row pairs chiffre3d from the left neighbor with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g

                        calcseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If

                        calcseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If

                        calcseul.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled the same way as in mode one, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre5.Text = chiffre4b
                        calcseul.chiffre6.Text = chiffre1h

                        calcseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcseul.chiffre5.Text = chiffre4b
                            calcseul.chiffre6.Text = chiffre1h
                        Else
                            calcseul.chiffre5.Text = chiffre1h
                            calcseul.chiffre6.Text = chiffre4b
                        End If
                        calcseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4b
                            calcseul.chiffre6.Text = chiffre1h
                        Else
                            calcseul.chiffre5.Text = chiffre1h
                            calcseul.chiffre6.Text = chiffre4b
                        End If

                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcseul.chiffre5.Text = chiffre4b
                            calcseul.chiffre6.Text = chiffre1h
                        Else
                            calcseul.chiffre5.Text = chiffre1h
                            calcseul.chiffre6.Text = chiffre4b
                        End If

                        calcseul.signe3.Text = ":"
                    End If
                End If

                ' Placeholders and disabled boxes mark every row whose neighbor was not found.
                If trd2 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If

                ' The labels are applied as in mode one.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Mode three runs only if neither side attach worked. Here this tile sits directly below a
        ' placed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The candidate's b edge faces this tile, so couleur1 ends in "b",
                                ' and any couleur 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target spot is 53 px below ctrl. Example: ctrl at Top 100,
                                ' Left 200 and this tile at Top 150, Left 195 gives 150 - 100 - 53
                                ' = -3 and -5, both within ±10, so it snaps to Top 153, Left 200.
                                If triangle54_2.Top - ctrl.Top - 53 <= 10 And triangle54_2.Top - ctrl.Top - 53 >= -10 And triangle54_2.Left - ctrl.Left <= 10 And triangle54_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The tile snaps straight under ctrl, with its Left equal
                                        ' to ctrl's.
                                        triangle54_2.Top = ctrl.Top + 53
                                        triangle54_2.Left = ctrl.Left
                                        triangle54_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch before the snap just moves the tile back,
                                        ' without touching Enabled or the counter.
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left

                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' A second neighbor 30 px to the left must show couleur 1 or 4 on its d edge. Its
            ' value is stored in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            ' This reverts the snap and re-enables the tile.
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left

                                            triangle54_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If
            ' A third neighbor 30 px to the right must show couleur 3 or 4 on its g edge. Its
            ' value is stored in chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle54_2.Left + 30 = ctrl3.Left And triangle54_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            ' This reverts the snap and re-enables the tile, as
                                            ' for the left neighbor.
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left

                                            triangle54_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' The same overlap test as in the other modes runs, now at the position under ctrl.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then

                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The first row of this form pairs the upper tile's chiffre2b with this tile's
            ' chiffre1h.
            If trg3 = 1 Then

                Dim calcseul As New calculseul
                calcseul.Show()

                If operation = 1 Then
                    calcseul.chiffre1.Text = chiffre2b
                    calcseul.chiffre2.Text = chiffre1h

                    calcseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first. Example: chiffre2b = 2 equals
                    ' chiffre1h = 2, so the Else branch runs and the row reads 2 - 2.
                    If chiffre2b > chiffre1h Then
                        calcseul.chiffre1.Text = chiffre2b
                        calcseul.chiffre2.Text = chiffre1h
                    Else
                        calcseul.chiffre1.Text = chiffre1h
                        calcseul.chiffre2.Text = chiffre2b
                    End If

                    calcseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcseul.chiffre1.Text = chiffre2b
                        calcseul.chiffre2.Text = chiffre1h
                    Else
                        calcseul.chiffre1.Text = chiffre1h
                        calcseul.chiffre2.Text = chiffre2b
                    End If
                    calcseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcseul.chiffre1.Text = chiffre2b
                        calcseul.chiffre2.Text = chiffre1h
                    Else
                        calcseul.chiffre1.Text = chiffre1h
                        calcseul.chiffre2.Text = chiffre2b
                    End If
                    calcseul.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbor's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre3.Text = chiffre3d
                        calcseul.chiffre4.Text = chiffre1g

                        calcseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If
                        calcseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If

                        calcseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcseul.chiffre3.Text = chiffre3d
                            calcseul.chiffre4.Text = chiffre1g
                        Else
                            calcseul.chiffre3.Text = chiffre1g
                            calcseul.chiffre4.Text = chiffre3d
                        End If

                        calcseul.signe2.Text = ":"
                    End If
                End If

                ' The third row pairs the right neighbor's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcseul.chiffre5.Text = chiffre4g
                        calcseul.chiffre6.Text = chiffre1d

                        calcseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcseul.chiffre5.Text = chiffre4g
                            calcseul.chiffre6.Text = chiffre1d
                        Else
                            calcseul.chiffre5.Text = chiffre1d
                            calcseul.chiffre6.Text = chiffre4g
                        End If
                        calcseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcseul.chiffre5.Text = chiffre4g
                            calcseul.chiffre6.Text = chiffre1d
                        Else
                            calcseul.chiffre5.Text = chiffre1d
                            calcseul.chiffre6.Text = chiffre4g
                        End If

                        calcseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcseul.chiffre5.Text = chiffre4g
                            calcseul.chiffre6.Text = chiffre1d
                        Else
                            calcseul.chiffre5.Text = chiffre1d
                            calcseul.chiffre6.Text = chiffre4g
                        End If

                        calcseul.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbors again produce "/" rows with disabled results.
                If trd3 = 0 Then
                    calcseul.chiffre3.Text = "/"
                    calcseul.chiffre4.Text = "/"
                    calcseul.resultat2.Text = "/"
                    calcseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcseul.chiffre5.Text = "/"
                    calcseul.chiffre6.Text = "/"
                    calcseul.resultat3.Text = "/"
                    calcseul.resultat3.Enabled = False
                End If


                ' The total is disabled only when this tile touched nothing but the tile above it.
                If trd3 = 0 And trh3 = 0 Then
                    calcseul.total.Text = "/"
                    calcseul.total.Enabled = False
                End If


                ' The labels are applied as in the other two modes.
                If chiffremultiple = 1 Then
                    calcseul.m1.Text = nombrechiffre & " x"
                    calcseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcseul.m3.Text = nombrechiffre & " x"
                        calcseul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcseul.m5.Text = nombrechiffre & " x"
                        calcseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' When no mode attached, the tile returns to triangle54_1's position. Failures inside a
        ' mode never get here because they exit earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_2.Top = triangle54_1.Top
            triangle54_2.Left = triangle54_1.Left
        End If

        ' Only a successful drop that passed every neighbor and overlap check reaches this point.
        ' It adds exactly one to the counter and shows the new total in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
