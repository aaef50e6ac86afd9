' Handles the mouse release on one draggable triangle tile, triangle21_4. A left release tries
' three placements in turn: 30 px right of a placed (disabled) tile, 30 px left of one, or 53 px
' below one. Each is accepted only when the drop lies within 10 px of the spot, is high enough
' above socle1, and the neighbour's colour code on the touching edge is allowed. A snap disables
' the tile, looks for further placed neighbours at exact offsets, rejects an exact overlap, and
' opens a calculseul form pairing the tile's fixed edge values 7, 5 and 2 with the neighbours'
' values from chiffrage(). Any rejection sends the tile back to triangle21_1's position, and only
' a drop that passes every check advances compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The three placement attempts run in a fixed order. The second runs only when the first found
    ''' no spot, and the third only when neither did. So a drop near two valid spots takes the first
    ''' attempt's spot, and at most one calculseul form opens per release.
    ''' </summary>
    Private Sub triangle21_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_4.MouseUpEvent
        ' e.button uses the usual mouse codes: 1 for left, 2 for right. A right click swaps this
        ' tile for triangle21_5, and the snap logic below does not run after a right release.
        If e.button = 2 Then
            ' The tile that is shown stays where it already sits, because nothing here moves
            ' triangle21_5 onto this tile's position. BringToFront keeps it above its sibling
            ' controls.
            triangle21_4.Visible = False
            triangle21_5.Visible = True
            triangle21_5.BringToFront()
            Exit Sub

        End If



        ' Only a left release clears _mouseDown. Any other button code except 2 still falls
        ' through to the placement logic below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are cleared on every release. Digits 1, 2 and 3 belong to the three placement
        ' attempts. trg marks the main snap of that attempt, and trd and trh mark the two extra
        ' neighbours found after it. Together they decide which calculation rows are filled and
        ' whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values on this tile's three edges: 7 on the g side, 5 on the d side
        ' and 2 on the h side. Each is paired in the calculation form with the value chiffrage()
        ' yields for the neighbour edge that touches it.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1h = 2
        ' First attempt: the tile goes 30 px to the right of a placed tile, so its g edge (7)
        ' meets that tile's d edge. Names with suffixes 1, 3 and 5 are built for indices 1 to 61,
        ' and each name costs a full pass over Panel1.Controls, which makes 183 passes per scan.
        ' Only disabled controls are candidates, the same mark this tile takes once it snaps.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For a = 21 and b = 3, the name built is "triangle21_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The drop must lie more than one triangle1_1 height above socle1's top.
                        ' With socle1.Top at 400 and a height of 50, a Top of 349 qualifies but
                        ' 350 does not, so drops over the base never snap here.
                        If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle21_3" gives the key "coul21_3d". couleur_triangle() is
                            ' called with that key in couleur1, and couleur is read only after the
                            ' call.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' Both offsets from the target spot (ctrl.Top, ctrl.Left + 30) must
                            ' fall in -10..10 inclusive. For a placed tile at Left 100 and Top
                            ' 200, the target is Left 130, Top 200. A drop at Left 137, Top 195
                            ' gives offsets 7 and -5, so it snaps.
                            If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left + 30) <= 10 And triangle21_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' A d edge accepts colour 3 or 4. Elsewhere, g edges accept 2 or 4
                                ' and b edges accept 1 or 4, so 4 is accepted on every side. A
                                ' close tile with a wrong colour ends the handler at once, even if
                                ' a later control in the scan would have fitted.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"

                                    ' chiffrage() takes its key from chiffre, and its result is
                                    ' read from chiffred on the next line. The key must be set
                                    ' before the call, and the result copied before any later
                                    ' chiffrage() call overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved onto the exact spot because the neighbour
                                    ' and overlap checks that follow compare positions by plain
                                    ' equality. A tile left a few pixels off would find no
                                    ' neighbours there.
                                    triangle21_4.Top = ctrl.Top

                                    triangle21_4.Left = ctrl.Left + 30


                                    ' Disabling gives the tile the placed mark this handler
                                    ' requires of candidates. Its even suffix keeps it out of the
                                    ' odd-suffix scans, and the overlap scan skips it by name.
                                    triangle21_4.Enabled = False

                                    ' trg1 = 1 unlocks the two neighbour scans, the calculation
                                    ' form and the counter. It also keeps the second and third
                                    ' attempts from running.
                                    trg1 = 1

                                Else

                                    ' On a wrong colour, the tile returns to triangle21_1's
                                    ' position and the handler ends. No form opens and the counter
                                    ' is left unchanged.
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next


        Next


        ' After the snap, look for a placed tile exactly 30 px to the right on the same row. Its g
        ' edge meets this tile's d edge (5).
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()


                                ' Exact equality works because the snap above set this tile's
                                ' position exactly. The snap target sits 30 px to the left, so it
                                ' can never match this test.
                                If triangle21_4.Left + 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then

                                    ' A neighbour with the wrong colour undoes the whole
                                    ' placement, not just this contact.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled is restored because the tile was disabled when
                                        ' it snapped. Without this it would keep the placed mark
                                        ' while sitting at its home spot.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next


            Next

        End If





        ' Look for a placed tile exactly 53 px above, at the same Left. Its b edge meets this
        ' tile's h edge (2).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same rollback as for the right neighbour:
                                        ' the tile goes home, is re-enabled, and the handler ends.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If


        ' Overlap check over the even suffixes 2, 4 and 6, which the placement scans never look
        ' at. A disabled tile at exactly this tile's position, other than this tile itself,
        ' rejects the drop. The check runs even when the first attempt did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                ' Enabled is restored before the tile goes home, since the snap
                                ' may already have disabled it. Exiting here also skips the form
                                ' and the counter.
                                triangle21_4.Enabled = True
                                triangle21_4.Top = triangle21_1.Top
                                triangle21_4.Left = triangle21_1.Left
                                triangle21_4.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next


        Next


        ' Open the calculation form for the first attempt. Row 1 pairs the target's d value with
        ' 7, row 2 pairs the right neighbour's g value with 5, and row 3 pairs the upper
        ' neighbour's b value with 2.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()

            ' operation chooses the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves row 1's numbers and sign untouched.
            If operation = 1 Then

                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the greater value first, so 3 against 7 shows "7 - 3" rather
                ' than "3 - 7". On a tie the tile's own value goes first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd + 1) is 1 or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts the
                ' tile's own value first. The factor order is random only for multiplication.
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
                ' Division orders its operands the same way as subtraction, greater value first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"


            End If

            ' Row 2 is filled only when the right neighbour was found. The same four operation
            ' cases apply to chiffre3g against the tile's d value 5.
            If trd1 = 1 Then
                If operation = 1 Then


                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater value first. On a tie the tile's value 5 leads.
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
            ' Row 3 is filled only when the upper neighbour was found, pairing chiffre4b with the
            ' tile's h value 2.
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

            ' A row with no neighbour shows "/" in both numbers and its result box. The result box
            ' is also disabled so it takes no input.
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
            ' The total box is disabled only when row 1 is the sole filled row.
            If trd1 = 0 And trh1 = 0 Then

                calc.total.Text = "/"
                calc.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". Labels of unfilled rows are left as they were. m1 and m2 are always set
            ' because row 1 exists whenever this form opens.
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


        ' Second attempt, reached only when the first found no spot: the tile goes 30 px to the
        ' left of a placed tile, so its d edge (5) meets that tile's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The target spot is (ctrl.Top, ctrl.Left - 30). A placed tile at
                                ' Left 100 gives a target Left of 70, and a drop at Left 62 is 8
                                ' short, so it still snaps if Top is within 10.
                                If triangle21_4.Top - ctrl.Top <= 10 And triangle21_4.Top - ctrl.Top >= -10 And triangle21_4.Left - (ctrl.Left - 30) <= 10 And triangle21_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle21_4.Top = ctrl.Top
                                        triangle21_4.Left = ctrl.Left - 30
                                        triangle21_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' A wrong colour sends the tile home and ends the handler.
                                        ' Nothing is counted.
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Look for a left neighbour: a placed tile exactly 30 px to the left on the same row.
            ' Its d edge meets this tile's g edge (7). The snap target sits 30 px to the right, so
            ' it cannot match.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else

                                            ' This rollback re-enables the tile, since the snap
                                            ' above disabled it.
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Look for an upper neighbour as in the first attempt: same Left, 53 px higher, its b
            ' edge against this tile's h edge (2). chiffre4b is shared with the first attempt,
            ' which is harmless because only one attempt runs per release.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If triangle21_4.Top - 53 = ctrl3.Top And triangle21_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left
                                            triangle21_4.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This overlap check is the same as in the first attempt, run after this attempt's
            ' neighbour scans.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                    triangle21_4.Enabled = True
                                    triangle21_4.Top = triangle21_1.Top
                                    triangle21_4.Left = triangle21_1.Left
                                    triangle21_4.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next


            ' Calculation form for the second attempt. Row 1 pairs the target's g value with 5,
            ' row 2 pairs the left neighbour's d value with 7, and row 3 pairs the upper
            ' neighbour's b value with 2.
            If trg2 = 1 Then

                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then


                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Greater value first. On a tie the tile's value 5 leads.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' This is the same coin flip as in the first attempt, deciding the factor
                    ' order for row 1.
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


                ' Row 2 exists only if the left neighbour was found. Here the tile's g value 7 is
                ' the partner.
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
                ' Row 3 exists only if the upper neighbour was found, pairing chiffre4b with 2.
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
                ' Missing neighbours blank their rows and disable their result boxes, as in the
                ' first attempt.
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

                ' The m labels follow the same rule as in the first attempt, keyed on trd2 and
                ' trh2.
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


            ' Third attempt, reached only when neither side snap happened: the tile goes 53 px
            ' below a placed tile, so its h edge (2) meets that tile's b edge.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle21_4.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                    couleur_triangle()
                                    ' The target spot is (ctrl.Top + 53, ctrl.Left). For a placed
                                    ' tile at Top 100 the target Top is 153. A drop at Top 160
                                    ' gives 160 - 100 - 53 = 7, so it snaps if Left is also within
                                    ' 10.
                                    If triangle21_4.Top - ctrl.Top - 53 <= 10 And triangle21_4.Top - ctrl.Top - 53 >= -10 And triangle21_4.Left - ctrl.Left <= 10 And triangle21_4.Left - ctrl.Left >= -10 Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The tile is placed exactly so that the
                                            ' equality-based neighbour checks below can find tiles
                                            ' on its row.
                                            triangle21_4.Top = ctrl.Top + 53
                                            triangle21_4.Left = ctrl.Left

                                            triangle21_4.Enabled = False
                                            trg3 = 1
                                        Else

                                            ' A wrong colour on the upper tile's b edge sends the
                                            ' tile home and ends the handler.
                                            triangle21_4.Top = triangle21_1.Top
                                            triangle21_4.Left = triangle21_1.Left



                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next

                ' Look for a left neighbour of the lower spot: 30 px to the left on the same row,
                ' its d edge against this tile's g edge (7).
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                        couleur_triangle()
                                        If triangle21_4.Left - 30 = ctrl2.Left And triangle21_4.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1

                                            Else

                                                ' The rollback re-enables the tile, which the snap
                                                ' disabled.
                                                triangle21_4.Top = triangle21_1.Top
                                                triangle21_4.Left = triangle21_1.Left
                                                triangle21_4.Enabled = True
                                                Exit Sub

                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        Next

                    Next

                End If
                ' Look for a right neighbour: 30 px to the right on the same row, its g edge
                ' against this tile's d edge (5). It is tracked by trh3 and chiffre4g even though
                ' this is a side contact.
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                        couleur_triangle()
                                        If triangle21_4.Left + 30 = ctrl3.Left And triangle21_4.Top = ctrl3.Top Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else

                                                triangle21_4.Top = triangle21_1.Top
                                                triangle21_4.Left = triangle21_1.Left
                                                triangle21_4.Enabled = True
                                                Exit Sub

                                            End If

                                        End If
                                    End If
                                End If
                            Next
                        Next

                    Next

                End If
                ' Same overlap check again, run after the third attempt's neighbour scans.
                For h = 1 To 61
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i

                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then

                                If ctrl4.Enabled = False Then
                                    If triangle21_4.Top = ctrl4.Top And triangle21_4.Left = ctrl4.Left And ctrl4.Name <> "triangle21_4" Then
                                        triangle21_4.Enabled = True
                                        triangle21_4.Top = triangle21_1.Top
                                        triangle21_4.Left = triangle21_1.Left
                                        triangle21_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If



                        Next

                    Next

                Next


                ' Calculation form for the third attempt. Row 1 pairs the upper tile's b value
                ' with 2, row 2 pairs the left neighbour's d value with 7, and row 3 pairs the
                ' right neighbour's g value with 5.
                If trg3 = 1 Then
                    Dim calc As New calculseul
                    calc.Show()


                    If operation = 1 Then


                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                        calc.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Greater value first. On a tie the tile's value 2 leads.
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

                    ' Row 2 exists only if the left neighbour was found, pairing chiffre3d with 7.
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

                    ' Row 3 exists only if the right neighbour was found, pairing chiffre4g with
                    ' 5.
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
                    ' Missing neighbours blank rows 2 and 3 and disable their result boxes, as in
                    ' the other attempts.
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



                    ' The m labels follow the same rule, keyed on trd3 and trh3.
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

        End If


        ' No attempt snapped, because the drop was too low over socle1 or not within 10 px of any
        ' spot, so the tile returns to triangle21_1's position. Colour and overlap rejections have
        ' already exited before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_4.Top = triangle21_1.Top
            triangle21_4.Left = triangle21_1.Left



        End If
        ' Only a drop that snapped and passed every neighbour and overlap check gets here.
        ' compteurtriangle counts those placements, and compteur displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
