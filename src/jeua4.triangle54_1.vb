' Handles the release of the mouse over the draggable tile triangle54_1 on Panel1, deciding
' whether the drop puts it next to an already placed tile and, if so, opening an arithmetic
' exercise built from the touching edges. Placed tiles are found by name and by Enabled being
' False. For each tile examined, couleur1 or chiffre is set first, then couleur_triangle or
' chiffrage is called, and couleur, chiffred, chiffreg or chiffreh is read straight after. Three
' anchoring passes run in turn (anchor on the left, on the right, below), each followed by
' neighbour checks, an overlap check and the filling of a new calculseul form. A rejected colour
' or an overlap sends the tile back to triangle54_2's position and ends the handler.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs once per button release; the outcome is shown only through the position and Enabled
    ''' state of triangle54_1, the shared tr* flags, a calculseul form, and the compteur counter.
    ''' </summary>
    Private Sub triangle54_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_1.MouseUpEvent
        ' Right button swaps this tile for triangle54_2 and raises it. Left button ends the drag.
        ' The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle54_1.Visible = False
            triangle54_2.Visible = True
            triangle54_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. A release with any other button except 2 (for
        ' example 4) leaves _mouseDown as it is but still runs all the placement checks below.
        If e.button = 1 Then _mouseDown = False


        ' All nine flags are reset on every release so that none carries over from the previous
        ' drop. The trg flags record which anchoring pass succeeded; the trd and trh flags record
        ' which extra neighbours were found in that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers for this tile's own three edges. chiffre1g is paired with a neighbour's d
        ' value, chiffre1d with a neighbour's g value, and chiffre1b with a neighbour's h value
        ' when the form is filled.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 9

        ' First pass: look for a placed tile whose right side this tile can sit against, that is,
        ' with this tile 30 pixels to its right. Only names ending in _2, _4 or _6 are searched
        ' here.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                ' Builds a name such as triangle12_4 and then scans every control on Panel1 for
                ' it. A name that matches no control is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate anchor must already be placed (disabled). It must also have
                        ' its Top above socle1.Top minus one tile height (measured on
                        ' triangle1_1), so tiles lower than that are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' The word triangle is eight characters long, so Mid from position 9
                            ' keeps only the index suffix. For triangle12_4 this gives coul12_4d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap tolerance is plus or minus 10 pixels on each axis around the
                            ' spot (anchor.Left + 30, anchor.Top). Example: an anchor at Left 100,
                            ' Top 200 and this tile dropped at Left 137, Top 195 gives offsets of
                            ' 7 and -5. Both lie within range, so the tile snaps.
                            If triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And (triangle54_1.Left - (ctrl.Left + 30) <= 10 And triangle54_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On this side, any couleur from 1 to 4 is accepted. Any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' The same coul key is passed to chiffrage, and chiffred is
                                    ' read right after. That value is copied into chiffre2d for
                                    ' the first row of the exercise.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping sets exact coordinates, which the neighbour checks
                                    ' below rely on. Disabling the tile marks it as placed for
                                    ' later scans.
                                    triangle54_1.Top = ctrl.Top
                                    triangle54_1.Left = ctrl.Left + 30
                                    triangle54_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the tile jumps back to where triangle54_2
                                    ' sits, and nothing else in this handler runs.
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Once anchored, look for a placed tile exactly 30 pixels to the right on the same row.
        ' Here the match must be exact, not within a tolerance, which works because both tiles
        ' were snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Only the tile whose Left equals this tile's Left plus 30 and
                                ' whose Top is equal counts. Example: this tile at (130, 200)
                                ' matches a neighbour at (160, 200).
                                If triangle54_1.Left + 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then
                                    ' A right-hand neighbour's g colour must be 3 or 4. Otherwise
                                    ' the whole placement is undone, including the snap made
                                    ' above.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Re-enabling here undoes the Enabled = False set at the
                                        ' snap, so the tile can be dragged again.
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' A second neighbour check, for a placed tile directly below: same Left, Top 53 pixels
        ' greater. Its h colour must be 1 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: this tile at Top 200 pairs with a tile at Top 253 and
                                ' the same Left. Tiles at any other distance are ignored.
                                If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over the names ending in _1, _3 or _5, which includes this tile's own
        ' family. It runs whether or not the first pass anchored the tile.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' A placed tile at exactly the same coordinates means two tiles would
                            ' be stacked. The name test stops triangle54_1 from matching itself
                            ' once it has been disabled by the snap.
                            If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                triangle54_1.Enabled = True

                                ' The stacked drop is cancelled: the tile returns to
                                ' triangle54_2's position and stays draggable.
                                triangle54_1.Top = triangle54_2.Top
                                triangle54_1.Left = triangle54_2.Left
                                triangle54_1.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created and shown for each successful drop. Its labels are
        ' filled after Show, so they change on a form that is already visible.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()


            ' operation is a shared setting. With 1, 2, 3 or 4 it selects the sign and operand
            ' order. With any other value, the first row's operands and sign are left unset.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger operand is written first when chiffre2d > chiffre1g
                ' holds. For example, 7 and 2 are shown as 7 - 2, so the expected difference is
                ' not negative.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 falls in [1, 3) and Int gives 1
                ' or 2 with equal chance. Example: Rnd = 0.7 gives 2.4, then 2, which puts
                ' chiffre1g first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with the larger value as the
                ' dividend when the comparison holds.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's g value with chiffre1d. It is filled
            ' only when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If

                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the lower neighbour's h value with chiffre4h against chiffre1b.
            ' It is filled only when that neighbour was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If

                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its row into "/" markers and disables the matching result
            ' box, so only the existing pairs can be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' With neither extra neighbour there is only one operation, so the total box is also
            ' marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets the prefix nombrechiffre followed
            ' by " x". The prefix is set only on rows that actually hold operands.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second pass, reached only when the first found no anchor: this tile may sit 30 pixels to
        ' the left of a placed tile, against its left side.
        If trg1 = 0 Then


            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is (anchor.Left - 30, anchor.Top), with the same
                                ' plus or minus 10 tolerance. Example: an anchor at Left 100 and a
                                ' drop at Left 75 gives 75 - 70 = 5, which snaps the tile to 70.
                                If triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And triangle54_1.Left - (ctrl.Left - 30) <= 10 And triangle54_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g colour must be 3 or 4 for the drop to stand.
                                    ' Its g value then becomes chiffre2g for the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' Besides trg2, the shared gauche flag is set to 1 here.
                                        ' This is the only pass that sets it.
                                        triangle54_1.Top = ctrl.Top
                                        triangle54_1.Left = ctrl.Left - 30
                                        triangle54_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Mirror of the right-neighbour check: a placed tile exactly 30 pixels further left on
            ' the same row must show a d colour from 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: this tile at Left 70 pairs only with a tile at Left
                                    ' 40 and the same Top.
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower-neighbour check, the same as in the first pass. It reuses chiffre4h, and its h
            ' colour must be 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same stacking check as after the first pass, now applied to the position reached
            ' by the second pass.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True

                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form filling for the second pass. Row 1 pairs chiffre2g with chiffre1d, and row 2
            ' pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()


                ' The operation cases follow the same pattern as the first pass: sum as written,
                ' larger first for subtraction and division, and random order for multiplication.
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 appears only when a left-hand neighbour was found in this pass.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the lower neighbour found in this pass, if any.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If

                ' Missing neighbours again produce "/" rows, disabled result boxes and, with
                ' neither neighbour, a disabled total.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' Third pass, reached only when neither side anchor was found: this tile may sit 53 pixels
        ' above a placed tile, in the same column.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 compares this tile's Top with anchor.Top - 53.
                                ' Example: an anchor at Top 253 and a drop at Top 196 gives 196 -
                                ' 253 + 53 = -4, which is within the tolerance, so the tile snaps
                                ' to Top 200.
                                If triangle54_1.Top - ctrl.Top + 53 <= 10 And triangle54_1.Top - ctrl.Top + 53 >= -10 And triangle54_1.Left - ctrl.Left <= 10 And triangle54_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The anchor below must show an h colour of 1 or 4. Its h
                                        ' value becomes chiffre2h, which is paired with chiffre1b
                                        ' in row 1.
                                        triangle54_1.Top = ctrl.Top - 53
                                        triangle54_1.Left = ctrl.Left
                                        triangle54_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After a vertical snap, a placed tile 30 pixels to the left must show a d colour from
            ' 1 to 4. Finding one sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile 30 pixels to the right must show a g colour of 3 or 4. Finding one
            ' also sets trd3, the same flag used for the left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle54_1.Left + 30 = ctrl3.Left And triangle54_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The stacking check, applied once more to the position reached by the vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True

                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling for the vertical pass. Row 1 pairs chiffre2h with chiffre1b, and row 2,
            ' when trd3 is set, pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If

                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' Row 2 is shown whenever either side neighbour set trd3, and it always uses
                ' chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If

                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' No step in this pass sets trh3, which stays 0 from the reset at the top. Because
                ' of that, row 3 always ends up as "/" here.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If

                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If

                ' Row markers and disabled boxes for the vertical pass follow the same rules as in
                ' the other two passes.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Any of the three anchoring passes counts as one more placed tile on the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor found in any pass: the tile returns to triangle54_2's position. Its Enabled
        ' state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_1.Top = triangle54_2.Top
            triangle54_1.Left = triangle54_2.Left

        End If
    End Sub
End Class
