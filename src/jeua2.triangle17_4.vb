' Handles the mouse-up on the triangle17_4 control inside Panel1 and tries to attach it to an
' already placed control, using three anchors tried in a fixed order: just right of one, just left
' of one, then just below one. Once an anchor is found, the control is snapped into place and
' disabled. The two other sides are then checked against exactly aligned placed controls, and an
' unacceptable couleur or an exact overlap sends the control back to triangle17_1's position and
' ends the handler. An accepted drop opens a calculseul window with one exercise per matched side,
' built according to operation, and raises compteurtriangle. The shared fields couleur, chiffred,
' chiffreg and chiffreb are filled by couleur_triangle and chiffrage from couleur1 and chiffre, so
' each must be set just before its call and read just after it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns early in four cases: a right-button swap, an unacceptable couleur on a side in
    ''' contact, an exact overlap with a placed even-numbered control, or no anchor at all. Only a
    ''' run that reaches the end with an anchor found raises compteurtriangle.
    ''' </summary>
    Private Sub triangle17_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_4.MouseUpEvent


        ' One result window per anchor stage. At most one of the three is created in a run,
        ' because stage 2 runs only when stage 1 found no anchor, and stage 3 only when neither of
        ' the first two did.
        Dim shwind1 As calculseul
        Dim shwind2 As calculseul
        Dim shwind3 As calculseul


        ' Button code 2 swaps this tile for triangle17_5 and brings that one to the front. The
        ' placement checks below do not run.
        If e.button = 2 Then
            ' The swap happens before _mouseDown is cleared or any stage flag is reset, so both
            ' keep the values they had before this release.
            triangle17_4.Visible = False
            triangle17_5.Visible = True
            triangle17_5.BringToFront()
            Exit Sub
        End If

        ' A left-button release ends the drag tracked by _mouseDown. Any other button code except
        ' 2 also falls through to the placement checks.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' Clear all stage flags before any test reads them. trg1 to trg3 record the anchor of each
        ' stage, and the trd and trh flags record the two further sides. Later steps and the final
        ' counter test rely on these starting at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this control's three sides. chiffre1g (5) is paired with the control 30
        ' px to the left (its d entry is read), chiffre1d (4) with the control 30 px to the right
        ' (its g entry), and chiffre1h (2) with the control 53 px above (its b entry).
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 2


        ' Stage 1: look for a placed odd-numbered control (suffix _1, _3 or _5, rows 1 to 61) that
        ' this control can sit immediately to the right of. These tests treat a disabled control
        ' as placed, which is how this handler marks triangle17_4 once it snaps.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' Builds the candidate name, for example a = 3, b = 5 gives triangle3_5. The inner
                ' loop then scans every Panel1 control for that name, so each candidate costs a
                ' full pass over the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only drops whose Top lies above socle1.Top minus one control height are
                        ' considered. A drop lower than that finds no anchor in this stage.
                        If ctrl.Enabled = False And triangle17_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle3_5 gives the key coul3_5d. For the key triangle61_5, the
                            ' 12-character length easily covers "61_5".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The test just below reads couleur right after this call on couleur1.
                            ' The assignment, the call and the read must stay together in this
                            ' order.
                            couleur_triangle()
                            ' A ten-pixel tolerance around the slot 30 px right of the candidate.
                            ' With the candidate at Left 200, Top 100, a drop at Left 235, Top 95
                            ' gives differences of 5 and -5 and matches; Left 245 gives 15 and
                            ' does not.
                            If triangle17_4.Top - ctrl.Top <= 10 And
                                triangle17_4.Top - ctrl.Top >= -10 And
                                triangle17_4.Left - (ctrl.Left + 30) <= 10 And
                                triangle17_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d entry accepts couleur 3 or 4 here. Every side test in this
                                ' handler accepts 4 together with one other value.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage receives the same key through chiffre, and its d
                                    ' result is copied at once into chiffre2d, which becomes an
                                    ' operand of the first exercise.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact slot, because the side checks that follow
                                    ' compare positions for exact equality with no tolerance.
                                    triangle17_4.Top = ctrl.Top
                                    triangle17_4.Left = (ctrl.Left + 30)
                                    triangle17_4.Enabled = False
                                    ' The scan does not stop here, so the remaining candidates are
                                    ' tested against the snapped position. A later match within
                                    ' tolerance would overwrite chiffre2d and the position again.
                                    trg1 = 1
                                Else
                                    ' An unacceptable couleur within tolerance sends the control
                                    ' back to triangle17_1's Top/Left and ends the handler. Stages
                                    ' 2 and 3 are never tried for this drop.
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' Right-hand side: a placed odd control exactly 30 px further right on the same Top must
        ' offer couleur 2 or 4 through its g entry. Having no such control is fine and just leaves
        ' trd1 at 0.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g entry is read because it is the side of the right-hand
                                ' control that faces this one.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle17_4.Left + 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second exercise row, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the control returns to
                                        ' triangle17_1's spot and is re-enabled, so the Enabled
                                        ' tests no longer count it as placed.
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        triangle17_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Top side: a placed odd control exactly 53 px higher at the same Left must offer couleur
        ' 1 or 4 through its b entry. Its number goes to chiffre4b for the third row.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If triangle17_4.Top - 53 = ctrl3.Top And triangle17_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rollback as for the right-hand side, including
                                        ' re-enabling, since the control was disabled by the snap.
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        triangle17_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If

                    Next
                Next
            Next

        End If
        ' Overlap check, run whether or not an anchor was found. If a disabled even-numbered
        ' control (_2, _4 or _6) already sits at exactly this Top/Left, the drop is refused and
        ' the control goes back to triangle17_1's spot.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle17_4 from matching itself. It is
                            ' even-numbered and was just disabled at this very position, so
                            ' without this test every snapped drop would be refused.
                            If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
                                triangle17_4.Enabled = True
                                triangle17_4.Top = triangle17_1.Top
                                triangle17_4.Left = triangle17_1.Left
                                triangle17_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Builds the first result window. It is shown before its fields are filled, and a new
        ' instance is created on every accepted stage 1 drop.
        If trg1 = 1 Then


            shwind1 = New calculseul
            shwind1.Show()

            ' operation chooses the exercise. Value 1 is addition, with the neighbour value first.
            ' Values 2 and 4 are subtraction and division, with the operand that compares greater
            ' written first. Value 3 is multiplication, with a random order. Any other value
            ' leaves chiffre1, chiffre2 and signe1 untouched.
            If operation = 1 Then
                shwind1.chiffre1.Text = chiffre2d
                shwind1.chiffre2.Text = chiffre1g
                shwind1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d = 3 and chiffre1g = 5 the window shows 5 - 3. When the
                ' two are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    shwind1.chiffre1.Text = chiffre2d
                    shwind1.chiffre2.Text = chiffre1g
                Else
                    shwind1.chiffre1.Text = chiffre1g
                    shwind1.chiffre2.Text = chiffre2d
                End If

                shwind1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before each draw in this
                ' handler.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    shwind1.chiffre1.Text = chiffre2d
                    shwind1.chiffre2.Text = chiffre1g
                Else
                    shwind1.chiffre1.Text = chiffre1g
                    shwind1.chiffre2.Text = chiffre2d
                End If
                shwind1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division follows the same ordering rule as subtraction, so the greater operand
                ' is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    shwind1.chiffre1.Text = chiffre2d
                    shwind1.chiffre2.Text = chiffre1g
                Else
                    shwind1.chiffre1.Text = chiffre1g
                    shwind1.chiffre2.Text = chiffre2d
                End If
                shwind1.signe1.Text = ":"

            End If

            ' Second row, filled only when the right-hand neighbour matched: chiffre3g with
            ' chiffre1d, using the same rules per operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then


                    shwind1.chiffre3.Text = chiffre3g
                    shwind1.chiffre4.Text = chiffre1d

                    shwind1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        shwind1.chiffre3.Text = chiffre3g
                        shwind1.chiffre4.Text = chiffre1d
                    Else
                        shwind1.chiffre3.Text = chiffre1d
                        shwind1.chiffre4.Text = chiffre3g
                    End If

                    shwind1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        shwind1.chiffre3.Text = chiffre3g
                        shwind1.chiffre4.Text = chiffre1d
                    Else
                        shwind1.chiffre3.Text = chiffre1d
                        shwind1.chiffre4.Text = chiffre3g
                    End If
                    shwind1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        shwind1.chiffre3.Text = chiffre3g
                        shwind1.chiffre4.Text = chiffre1d
                    Else
                        shwind1.chiffre3.Text = chiffre1d
                        shwind1.chiffre4.Text = chiffre3g
                    End If
                    shwind1.signe2.Text = ":"

                End If

            End If

            ' Third row, from the control above: chiffre4b with chiffre1h, again using the same
            ' rules per operation.
            If trh1 = 1 Then
                If operation = 1 Then

                    shwind1.chiffre5.Text = chiffre4b
                    shwind1.chiffre6.Text = chiffre1h
                    shwind1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        shwind1.chiffre5.Text = chiffre4b
                        shwind1.chiffre6.Text = chiffre1h
                    Else
                        shwind1.chiffre5.Text = chiffre1h
                        shwind1.chiffre6.Text = chiffre4b
                    End If
                    shwind1.signe3.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        shwind1.chiffre5.Text = chiffre4b
                        shwind1.chiffre6.Text = chiffre1h
                    Else
                        shwind1.chiffre5.Text = chiffre1h
                        shwind1.chiffre6.Text = chiffre4b
                    End If
                    shwind1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        shwind1.chiffre5.Text = chiffre4b
                        shwind1.chiffre6.Text = chiffre1h
                    Else
                        shwind1.chiffre5.Text = chiffre1h
                        shwind1.chiffre6.Text = chiffre4b
                    End If
                    shwind1.signe3.Text = ":"

                End If

            End If
            ' Rows without a matched neighbour get "/" in both operands and in their result box,
            ' and that box is disabled.
            If trd1 = 0 Then
                shwind1.chiffre3.Text = "/"
                shwind1.chiffre4.Text = "/"
                shwind1.resultat2.Text = "/"
                shwind1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                shwind1.chiffre5.Text = "/"
                shwind1.chiffre6.Text = "/"
                shwind1.resultat3.Text = "/"
                shwind1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, that is, when the
            ' drop touched only its anchor.
            If trd1 = 0 And trh1 = 0 Then
                shwind1.total.Text = "/"
                shwind1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Rows 2 and 3 get it only when their neighbour matched.
            If chiffremultiple = 1 Then
                shwind1.m1.Text = nombrechiffre & " x"
                shwind1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    shwind1.m3.Text = nombrechiffre & " x"
                    shwind1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    shwind1.m5.Text = nombrechiffre & " x"
                    shwind1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        '____________________ Quand l'essai se trompe __________________________

        If trg1 = 0 Then

            ' Stage 2, reached only when stage 1 found no anchor: look for a placed odd control
            ' that this one can sit immediately to the left of, using its g entry and the slot 30
            ' px to its left.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The key ends in g because the candidate's g entry faces this
                                ' control when this control is on its left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same ten-pixel window, centred on ctrl.Left - 30. A candidate at
                                ' Left 200, Top 100 accepts drops with Left 160 to 180 and Top 90
                                ' to 110, and snaps them to Left 170, Top 100.
                                If triangle17_4.Top - ctrl.Top <= 10 And
                                    triangle17_4.Top - ctrl.Top >= -10 And
                                    triangle17_4.Left - (ctrl.Left - 30) <= 10 And
                                    triangle17_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g entry accepts couleur 2 or 4. On success, chiffre2g is
                                    ' paired with chiffre1d in the first row.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_4.Top = ctrl.Top
                                        triangle17_4.Left = (ctrl.Left - 30)


                                        triangle17_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on a stage 2 anchor; this
                                        ' handler never sets it back.
                                        gauche = 1
                                    Else
                                        ' Unlike the side checks, this rollback does not touch
                                        ' Enabled. The control has not been disabled by this stage
                                        ' when this branch is taken at the first match.
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Left-hand side: a placed odd control exactly 30 px further left on the same Top,
            ' read through its d entry with couleur 3 or 4, supplies chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' Exact equality, not tolerance: the snap above already put
                                    ' this control on the grid, so a neighbour lined up with it
                                    ' must sit exactly 30 px away.
                                    If triangle17_4.Left - 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Top side, same rule as in stage 1: exactly 53 px above, read through its b entry
            ' with couleur 1 or 4, result in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If triangle17_4.Top - 53 = ctrl3.Top And triangle17_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' Same overlap refusal as after stage 1. It runs before the window is opened, so a
            ' refused drop produces no exercise and no counter increase.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
                                    triangle17_4.Enabled = True
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    triangle17_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second result window, built like the first but with the pairs the other way round:
            ' chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                shwind2 = New calculseul
                shwind2.Show()

                ' As in stage 1, operations 2 and 4 put the greater operand first and operation 3
                ' picks a random order.
                If operation = 1 Then
                    shwind2.chiffre1.Text = chiffre2g
                    shwind2.chiffre2.Text = chiffre1d
                    shwind2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        shwind2.chiffre1.Text = chiffre2g
                        shwind2.chiffre2.Text = chiffre1d
                    Else
                        shwind2.chiffre1.Text = chiffre1d
                        shwind2.chiffre2.Text = chiffre2g
                    End If
                    shwind2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        shwind2.chiffre1.Text = chiffre2g
                        shwind2.chiffre2.Text = chiffre1d
                    Else
                        shwind2.chiffre1.Text = chiffre1d
                        shwind2.chiffre2.Text = chiffre2g
                    End If
                    shwind2.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        shwind2.chiffre1.Text = chiffre2g
                        shwind2.chiffre2.Text = chiffre1d
                    Else
                        shwind2.chiffre1.Text = chiffre1d
                        shwind2.chiffre2.Text = chiffre2g
                    End If
                    shwind2.signe1.Text = ":"

                End If

                ' Second row only if the left-hand neighbour matched. Its d value meets this
                ' control's g number (5).
                If trd2 = 1 Then
                    If operation = 1 Then

                        shwind2.chiffre3.Text = chiffre3d
                        shwind2.chiffre4.Text = chiffre1g
                        shwind2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            shwind2.chiffre3.Text = chiffre3d
                            shwind2.chiffre4.Text = chiffre1g
                        Else
                            shwind2.chiffre3.Text = chiffre1g
                            shwind2.chiffre4.Text = chiffre3d
                        End If

                        shwind2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            shwind2.chiffre3.Text = chiffre3d
                            shwind2.chiffre4.Text = chiffre1g
                        Else
                            shwind2.chiffre3.Text = chiffre1g
                            shwind2.chiffre4.Text = chiffre3d
                        End If
                        shwind2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            shwind2.chiffre3.Text = chiffre3d
                            shwind2.chiffre4.Text = chiffre1g
                        Else
                            shwind2.chiffre3.Text = chiffre1g
                            shwind2.chiffre4.Text = chiffre3d
                        End If
                        shwind2.signe2.Text = ":"

                    End If

                End If

                ' Third row from the control above, identical in form to the first window's third
                ' row.
                If trh2 = 1 Then

                    If operation = 1 Then

                        shwind2.chiffre5.Text = chiffre4b
                        shwind2.chiffre6.Text = chiffre1h
                        shwind2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            shwind2.chiffre5.Text = chiffre4b
                            shwind2.chiffre6.Text = chiffre1h
                        Else
                            shwind2.chiffre5.Text = chiffre1h
                            shwind2.chiffre6.Text = chiffre4b
                        End If
                        shwind2.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            shwind2.chiffre5.Text = chiffre4b
                            shwind2.chiffre6.Text = chiffre1h
                        Else
                            shwind2.chiffre5.Text = chiffre1h
                            shwind2.chiffre6.Text = chiffre4b
                        End If
                        shwind2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            shwind2.chiffre5.Text = chiffre4b
                            shwind2.chiffre6.Text = chiffre1h
                        Else
                            shwind2.chiffre5.Text = chiffre1h
                            shwind2.chiffre6.Text = chiffre4b
                        End If
                        shwind2.signe3.Text = ":"

                    End If

                End If
                ' Unmatched rows are blanked and disabled the same way as in the first window. The
                ' total box is disabled only when both are missing.
                If trd2 = 0 Then
                    shwind2.chiffre3.Text = "/"
                    shwind2.chiffre4.Text = "/"
                    shwind2.resultat2.Text = "/"
                    shwind2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    shwind2.chiffre5.Text = "/"
                    shwind2.chiffre6.Text = "/"
                    shwind2.resultat3.Text = "/"
                    shwind2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    shwind2.total.Text = "/"
                    shwind2.total.Enabled = False
                End If
                ' Same multiplier labels as in the first window, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    shwind2.m1.Text = nombrechiffre & " x"
                    shwind2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        shwind2.m3.Text = nombrechiffre & " x"
                        shwind2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        shwind2.m5.Text = nombrechiffre & " x"
                        shwind2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        '______________________ Deuxième tiroire____________________  __________________________________________________________________________________________________

        If trg1 = 0 And trg2 = 0 Then
            ' Stage 3, only when neither side anchor was found: this control is tried directly
            ' below a placed odd control, 53 px lower at the same Left.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The candidate's b entry faces a control placed below it, so that
                                ' key goes to both couleur_triangle and chiffrage.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()
                                ' Tolerance on the vertical offset: for a candidate at Top 100,
                                ' Left 200, a drop at Top 160, Left 195 gives 160 - 100 - 53 = 7
                                ' and -5, both within ten. It snaps to Top 153, Left 200.
                                If triangle17_4.Top - ctrl.Top - 53 <= 10 And
                                    triangle17_4.Top - ctrl.Top - 53 >= -10 And
                                    triangle17_4.Left - ctrl.Left <= 10 And
                                    triangle17_4.Left - ctrl.Left >= -10 Then

                                    ' The b entry requires couleur 1 or 4. The value goes to
                                    ' chiffre2b, paired with chiffre1h in the first row.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle17_4.Top = ctrl.Top + 53
                                        triangle17_4.Left = ctrl.Left
                                        triangle17_4.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If


                    Next
                Next
            Next


            ' With the control now hanging below, both horizontal neighbours are tested: the left
            ' one through its d entry (chiffre3d, trd3) and the right one through its g entry
            ' (chiffre4g, trh3).
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    ' The left neighbour must sit exactly 30 px to the left on the
                                    ' snapped Top.
                                    If triangle17_4.Left - 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Right-hand neighbour exactly 30 px to the right at the same Top, read through its g
            ' entry with couleur 2 or 4.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle17_4.Left + 30 = ctrl3.Left And triangle17_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            ' In this stage trh3 marks the right-hand neighbour,
                                            ' so the third row pairs chiffre4g with chiffre1d
                                            ' instead of using a control above.
                                            trh3 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' Final overlap refusal for stage 3, identical to the two earlier ones.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
                                    triangle17_4.Enabled = True
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    triangle17_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Third result window: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d with
            ' chiffre1g, and row 3 is chiffre4g with chiffre1d, each using the same rules per
            ' operation.
            If trg3 = 1 Then
                shwind3 = New calculseul
                shwind3.Show()

                If operation = 1 Then

                    shwind3.chiffre1.Text = chiffre2b
                    shwind3.chiffre2.Text = chiffre1h
                    shwind3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        shwind3.chiffre1.Text = chiffre2b
                        shwind3.chiffre2.Text = chiffre1h
                    Else
                        shwind3.chiffre1.Text = chiffre1h
                        shwind3.chiffre2.Text = chiffre2b
                    End If

                    shwind3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        shwind3.chiffre1.Text = chiffre2b
                        shwind3.chiffre2.Text = chiffre1h
                    Else
                        shwind3.chiffre1.Text = chiffre1h
                        shwind3.chiffre2.Text = chiffre2b
                    End If
                    shwind3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        shwind3.chiffre1.Text = chiffre2b
                        shwind3.chiffre2.Text = chiffre1h
                    Else
                        shwind3.chiffre1.Text = chiffre1h
                        shwind3.chiffre2.Text = chiffre2b
                    End If
                    shwind3.signe1.Text = ":"

                End If


                ' Second row only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then

                        shwind3.chiffre3.Text = chiffre3d
                        shwind3.chiffre4.Text = chiffre1g
                        shwind3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            shwind3.chiffre3.Text = chiffre3d
                            shwind3.chiffre4.Text = chiffre1g
                        Else
                            shwind3.chiffre3.Text = chiffre1g
                            shwind3.chiffre4.Text = chiffre3d
                        End If

                        shwind3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            shwind3.chiffre3.Text = chiffre3d
                            shwind3.chiffre4.Text = chiffre1g
                        Else
                            shwind3.chiffre3.Text = chiffre1g
                            shwind3.chiffre4.Text = chiffre3d
                        End If
                        shwind3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            shwind3.chiffre3.Text = chiffre3d
                            shwind3.chiffre4.Text = chiffre1g
                        Else
                            shwind3.chiffre3.Text = chiffre1g
                            shwind3.chiffre4.Text = chiffre3d
                        End If
                        shwind3.signe2.Text = ":"

                    End If

                End If

                ' Third row from the right-hand neighbour rather than from a control above, as
                ' trh3 was set by the g-entry check.
                If trh3 = 1 Then
                    If operation = 1 Then

                        shwind3.chiffre5.Text = chiffre4g
                        shwind3.chiffre6.Text = chiffre1d
                        shwind3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            shwind3.chiffre5.Text = chiffre4g
                            shwind3.chiffre6.Text = chiffre1d
                        Else
                            shwind3.chiffre5.Text = chiffre1d
                            shwind3.chiffre6.Text = chiffre4g
                        End If
                        shwind3.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            shwind3.chiffre5.Text = chiffre4g
                            shwind3.chiffre6.Text = chiffre1d
                        Else
                            shwind3.chiffre5.Text = chiffre1d
                            shwind3.chiffre6.Text = chiffre4g
                        End If
                        shwind3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            shwind3.chiffre5.Text = chiffre4g
                            shwind3.chiffre6.Text = chiffre1d
                        Else
                            shwind3.chiffre5.Text = chiffre1d
                            shwind3.chiffre6.Text = chiffre4g
                        End If
                        shwind3.signe3.Text = ":"

                    End If

                End If
                ' Unmatched rows and, when both are missing, the total box are blanked and
                ' disabled as in the other windows.
                If trd3 = 0 Then
                    shwind3.chiffre3.Text = "/"
                    shwind3.chiffre4.Text = "/"
                    shwind3.resultat2.Text = "/"
                    shwind3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    shwind3.chiffre5.Text = "/"
                    shwind3.chiffre6.Text = "/"
                    shwind3.resultat3.Text = "/"
                    shwind3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    shwind3.total.Text = "/"
                    shwind3.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    shwind3.m1.Text = nombrechiffre & " x"
                    shwind3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        shwind3.m3.Text = nombrechiffre & " x"
                        shwind3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        shwind3.m5.Text = nombrechiffre & " x"
                        shwind3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No stage found an anchor, so the control returns to triangle17_1's Top/Left. It is still
        ' enabled here, because it is disabled only when an anchor is found.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_4.Top = triangle17_1.Top
            triangle17_4.Left = triangle17_1.Left
        End If

        ' At most one stage can anchor, so exactly one flag is 1 here. The counter rises by one
        ' per accepted drop, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
