' Handles the release of tile triangle49_2 on Panel1. It tries to snap the tile beside an already
' placed tile and checks that the colour codes of the touching sides match; if they do, it opens a
' calculseul window with one arithmetic pair for each touching side. Placement runs as up to three
' ordered attempts: right of an anchor, left of it, then below it. Each attempt snaps to a first
' neighbour, then looks for second and third neighbours at exact offsets. couleur_triangle and
' chiffrage exchange data through the shared fields couleur1/couleur and
' chiffre/chiffred/chiffreg/chiffreb, so each call must come right after its input string is set.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle49_2. The flow is: reset the nine side
    ''' flags, try the three placement attempts in order, reject overlaps, fill a calculseul window,
    ''' and update the placement counter. Every early Exit Sub below leaves the counter untouched,
    ''' and no calculation window is opened for that release.
    ''' </summary>
    Private Sub triangle49_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_2.MouseUpEvent
        ' Button 2 swaps this tile for triangle49_3 and brings that one to the front. Button 1
        ' ends the drag. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle49_2.Visible = False
            triangle49_3.Visible = True
            triangle49_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button except the right one gets past
        ' the first test without ending the drag, yet it still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are named by attempt and side. Suffix 1 is the "right of anchor" attempt, 2 is
        ' "left of anchor" and 3 is "below anchor". The g flag marks the first snap, and the d and
        ' h flags mark the second and third neighbours found. They are cleared on every release,
        ' so the end-of-handler tests only see what this release found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own side values. Each is shown in the calculseul window next to
        ' the value read from whichever neighbour touches that side: chiffre1g goes with the left
        ' neighbour, chiffre1d with the right one, and chiffre1h with the one above or below.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 2
        ' Attempt 1 looks for an anchor among tiles whose name ends in an odd index (1, 3 or 5),
        ' for rows 1 to 61, which gives 183 candidate names. triangle49_2 has an even index, so it
        ' can never be its own anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                ' A control is found by scanning all of Panel1's controls and comparing names.
                ' Every candidate name therefore costs one full pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed anchors. The drop must also be high
                        ' enough: with socle1.Top = 400 and triangle1_1.Height = 53,
                        ' triangle49_2.Top has to be below 347, or no anchor is considered in this
                        ' attempt.
                        If ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then

                            ' The colour key is built from the anchor's name. "triangle" is 8
                            ' characters, so Mid from position 9 keeps the suffix: triangle12_3
                            ' gives "coul12_3d". The trailing letter picks the anchor side being
                            ' checked, here its "d" side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur right after this call, so couleur1 must
                            ' be set before the call and couleur must not be read before it.
                            couleur_triangle()

                            ' This is a snap tolerance of ±10 pixels around the point 30 pixels
                            ' right of the anchor. For an anchor at (Left 100, Top 200), a tile
                            ' dropped at (136, 207) passes because 136 − 130 = 6 and 207 − 200 =
                            ' 7. A tile at (145, 200) fails because 145 − 130 = 15.
                            If triangle49_2.Top - ctrl.Top <= 10 And triangle49_2.Top - ctrl.Top >= -10 And triangle49_2.Left - (ctrl.Left + 30) <= 10 And triangle49_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side only colour codes 1 and 4 are accepted. Any other
                                ' value sends the tile back and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and its result is taken from
                                    ' chiffred, which matches the "d" letter in the key. chiffre2d
                                    ' is later paired with chiffre1g in the first row of the
                                    ' calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile snaps to exact coordinates. This is what lets the
                                    ' later neighbour searches use exact equality instead of a
                                    ' tolerance. Disabling the tile makes it pass the same
                                    ' "Enabled = False" test this handler uses for placed tiles.
                                    triangle49_2.Top = ctrl.Top
                                    triangle49_2.Left = ctrl.Left + 30
                                    triangle49_2.Enabled = False
                                    trg1 = 1
                                Else

                                    ' On a colour mismatch the tile returns to triangle49_1's
                                    ' position. Enabled is not touched because this step has not
                                    ' disabled the tile yet.
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left

                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' This runs only after a snap in attempt 1. It looks for a second placed tile exactly 30
        ' pixels to the right at the same Top. The tile's own position is now exact, so no
        ' tolerance is needed.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's "g" side is checked, because it touches
                                ' this tile from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with triangle49_2 snapped at Left 130 and Top 200,
                                ' only a placed tile at exactly (160, 200) matches.
                                If triangle49_2.Left + 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                    ' The accepted codes on this side are 3 and 4. The matched
                                    ' value goes into chiffre3g and is later paired with chiffre1d
                                    ' in row 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the earlier snap. The tile goes
                                        ' back to triangle49_1 and is re-enabled, because attempt
                                        ' 1 had already disabled it.
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a third placed tile exactly 53 pixels above, in the same column. Its "b"
        ' side is compared with this tile's chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, with triangle49_2 at Top 200, only a placed tile
                                ' with Top 147 and the same Left qualifies.
                                If triangle49_2.Top - 53 = ctrl3.Top And triangle49_2.Left = ctrl3.Left Then
                                    ' Any colour code from 1 to 4 is accepted on the "b" side. Any
                                    ' other value rejects the whole placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' This rejection also re-enables the tile, undoing the
                                        ' snap made in attempt 1.
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check against placed tiles with even indices (2, 4 or 6). An even
        ' tile with exactly the same Top and Left means the spot is taken. It runs whether or not
        ' attempt 1 snapped, but only an exact coordinate match triggers it.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle49_2 is itself an even-indexed tile, so its own name is
                            ' excluded. Otherwise it would always collide with itself once
                            ' disabled.
                            If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                ' The snap is undone even though trg1 may already be 1. Leaving
                                ' here skips both the counter and the calculation window, so an
                                ' overlapping drop counts as a failed placement.
                                triangle49_2.Enabled = True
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


        ' The calculation window is filled only when attempt 1 snapped. Row 1 always uses the
        ' anchor's value chiffre2d against this tile's chiffre1g.
        If trg1 = 1 Then
            Dim calc As New calculseul

            ' The window is shown before its fields are filled, so every text set below goes into
            ' a form that is already visible.
            calc.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value no branch writes the row 1 fields or signe1.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater is put first. With chiffre2d =
                ' 3 and chiffre1g = 8, the Else branch shows "8 - 3". Equal values also take the
                ' Else branch.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order of the two factors is random. Randomize reseeds Rnd
                ' before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd lies in [0, 2), Int gives 0 or 1, and
                ' adding 1 gives 1 or 2. For example, Rnd = 0.7 gives 1.4, then 1, then 2, which
                ' takes the Else branch and puts this tile's value first.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same "greater value first" order as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If


            ' Row 2 is filled only if a right-hand neighbour was found. It pairs that neighbour's
            ' chiffre3g with this tile's chiffre1d.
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
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' Row 3 is filled only if a neighbour above was found. It pairs chiffre4b with this
            ' tile's chiffre1h.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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

            ' A row with no neighbour gets "/" in its operand and result boxes. Its result box is
            ' disabled so nothing can be entered there.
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
            ' With neither extra neighbour only row 1 is left, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets a "nombrechiffre x" label in front
            ' of both operands. Rows shown as "/" keep their labels as they are.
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

        ' Attempt 2 runs only if attempt 1 did not snap. It places the tile to the left of an
        ' anchor instead of to its right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's "g" side is checked now, because this tile touches
                                ' the anchor from the left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target point is 30 pixels left of the anchor. For an anchor
                                ' at Left 100 and Top 200, a drop at (75, 195) passes because 75 −
                                ' 70 = 5 and 195 − 200 = −5.
                                If triangle49_2.Top - ctrl.Top <= 10 And triangle49_2.Top - ctrl.Top >= -10 And triangle49_2.Left - (ctrl.Left - 30) <= 10 And triangle49_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' On the "g" side codes 3 and 4 are accepted. The anchor's
                                    ' value goes into chiffre2g, which row 1 pairs with chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle49_2.Top = ctrl.Top
                                        triangle49_2.Left = ctrl.Left - 30
                                        triangle49_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else

                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' This looks for a second placed tile exactly 30 pixels further left, reading its "d"
            ' side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example, with triangle49_2 at Left 70, only a placed
                                    ' tile at Left 40 with the same Top matches.
                                    If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                        ' Codes 1 or 4 are accepted. chiffre3d is later paired
                                        ' with chiffre1g in row 2.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection re-enables the tile, since attempt 2
                                            ' had disabled it when snapping.
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' As in attempt 1, this looks for a tile exactly 53 pixels above, reading its "b" side
            ' into chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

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
                            End If
                        Next
                    Next
                Next
            End If

            ' The same even-index overlap check runs again, against attempt 2's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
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


            ' Attempt 2's rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The ordering rules are the same as in attempt 1.
            If trg2 = 1 Then
                Dim calc As New calculseul

                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction puts the value that compares greater first. With chiffre2g = 5
                    ' and chiffre1d = 1, the row shows "5 - 1".
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This draws a 1 or a 2 to decide which factor comes first, exactly as in
                    ' attempt 1.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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


                ' Row 2 appears only if trd2 was set, meaning a left-hand neighbour was found
                ' after the snap.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 3 appears only if a tile exactly 53 pixels above was found.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

                ' Rows with no neighbour show "/" and have their result boxes disabled, as in
                ' attempt 1.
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


                ' The multiple labels go on row 1 and on any neighbour rows that were actually
                ' filled.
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


        ' Attempt 3 runs only if neither side attempt snapped. It places the tile 53 pixels below
        ' an anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's "b" side is checked, because the anchor sits above
                                ' this tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target point is 53 pixels below the anchor in the same
                                ' column. For an anchor at (100, 200), a drop at (104, 258) passes
                                ' because 258 − 200 − 53 = 5 and 104 − 100 = 4.
                                If triangle49_2.Top - ctrl.Top - 53 <= 10 And triangle49_2.Top - ctrl.Top - 53 >= -10 And triangle49_2.Left - ctrl.Left <= 10 And triangle49_2.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 is accepted. The anchor's value goes
                                    ' into chiffre2b, which row 1 pairs with chiffre1h.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The snap sets Top to exactly anchor Top + 53. The left
                                        ' and right searches below depend on this exact value.
                                        triangle49_2.Top = ctrl.Top + 53
                                        triangle49_2.Left = ctrl.Left
                                        triangle49_2.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' This looks for a placed tile exactly 30 pixels to the left and reads its "d" side
            ' into chiffre3d, which is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example, with triangle49_2 at (100, 253), only a placed
                                    ' tile at (70, 253) matches.
                                    If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' This rejection re-enables the tile that attempt 3
                                            ' had disabled and returns it to triangle49_1.
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a placed tile exactly 30 pixels to the right and reads its "g" side.
            ' In this attempt the right-hand result is stored in chiffre4g and flagged with trh3,
            ' so it fills row 3 rather than row 2.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' For example, with triangle49_2 at (100, 253), only a placed
                                    ' tile at (130, 253) matches.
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
                            End If
                        Next
                    Next
                Next
            End If

            ' The even-index overlap check runs a third time, for attempt 3's position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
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

            ' Attempt 3's rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calc As New calculseul

                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, the greater value goes first for subtraction. With chiffre2b = 2
                    ' and chiffre1h = 2 the values are equal, so the Else branch shows "2 - 2".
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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


                ' Row 2 is filled only when the left neighbour was found.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

                ' Row 3 here holds the right-hand neighbour's pair, chiffre4g against chiffre1d.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

                ' Rows with no neighbour show "/" and have their result boxes disabled, as in the
                ' other attempts.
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


                ' The multiple labels follow the same rule as in the other attempts: row 1 always
                ' gets them, rows 2 and 3 only when filled.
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
        ' If no attempt snapped, the tile returns to triangle49_1's position. It was never
        ' disabled, so Enabled needs no change.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_2.Top = triangle49_1.Top
            triangle49_2.Left = triangle49_1.Left
        End If

        ' The counter rises by one only when this release ended with a snap. Any early exit for a
        ' colour mismatch or overlap leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
