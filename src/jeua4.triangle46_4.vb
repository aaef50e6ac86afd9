' Handles the release of the draggable tile triangle46_4 on Panel1: a right click swaps it for
' triangle46_5, and any other button tries to snap it next to a tile that is already placed
' (disabled). Placement is tried in a fixed order: 30 px right of a placed tile, then 30 px left
' of one, then 53 px below one. Each attempt checks colour codes and collects the number that each
' touching neighbour offers, then refuses a slot already held by an even-suffix tile. A successful
' drop opens a calculseul form with one to three number pairs under the operator chosen by
' operation, and it raises the placement counter. The handler shares form-level state with
' couleur_triangle and chiffrage: couleur1 or chiffre must be set before each call, and couleur or
' chiffred, chiffreg or chiffreb is read straight after it.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the tile. Button 2 takes the swap path; every other button
    ''' value goes through the whole placement logic below.
    ''' </summary>
    Private Sub triangle46_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_4.MouseUpEvent
        ' Right button: this tile is hidden and triangle46_5 is shown on top in its place. The
        ' placement checks below do not run after this.
        If e.button = 2 Then
            triangle46_4.Visible = False
            triangle46_5.Visible = True
            triangle46_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Other non-right buttons still run placement but
        ' leave that drag flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset so a previous drop cannot leak into this one. trgN marks that
        ' attempt N snapped, and trdN and trhN mark that its second and third neighbour checks
        ' matched. They decide which rows of the calculseul form get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's three fixed numbers as the code pairs them. chiffre1g goes with a
        ' neighbour's "d" number, chiffre1d with a "g" number, and chiffre1h with a "b" number.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 3
        ' First attempt: find a placed tile that this one can sit 30 px to the right of. Only
        ' names with odd suffixes 1, 3 and 5 up to index 61 are candidates. Each of these 183
        ' names is matched by a full scan of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles act as anchors, and only while this tile's Top is
                        ' above socle1.Top minus one tile height. Example: with socle1.Top 500 and
                        ' a height of 50, a drop at Top 460 fails this test in every attempt, so
                        ' the tile is sent home at the end.
                        If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix, and a
                            ' length of 12 takes whatever remains, so "triangle12_3" gives
                            ' "coul12_3d". couleur is read after couleur_triangle runs with this
                            ' name. It is recomputed for every placed candidate, not only for the
                            ' one in range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: within 10 px either way of the point 30 px right of the
                            ' anchor, on the anchor's row. Example: an anchor at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give offsets 6 and -5, so the tile
                            ' snaps to Left 230, Top 100.
                            If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left + 30) <= 10 And triangle46_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 pass for the anchor's "d" side. Checks on "g"
                                ' sides accept any code from 1 to 4.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage takes its input name from chiffre. chiffred is
                                    ' read right after it as the anchor's number, which the form
                                    ' pairs with chiffre1g in row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle46_4.Top = ctrl.Top
                                    triangle46_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The scan keeps going
                                    ' after a snap, so later candidates are compared with the
                                    ' snapped position rather than the drop point.
                                    triangle46_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A code mismatch inside the window sends the tile back to
                                    ' triangle46_1's position and stops at once. No form is shown
                                    ' and the counter is not raised.
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Second neighbour for the first attempt: a placed tile exactly 30 px further right on the
        ' same row. Exact equality is enough here because the tile has just been moved onto the
        ' anchor's grid position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The same name building is used with the "g" suffix, and any code
                                ' from 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_4.Left + 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the tile, because the
                                        ' first pass disabled it on snap. Without this it would
                                        ' sit at home still marked as placed.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Third neighbour for the first attempt: a placed tile directly above, 53 px higher in the
        ' same column. Its "b" code must be 1 or 4. Example: after a snap to Top 100, Left 230,
        ' the check looks for a tile at Top 47, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' The rejection is the same as for the side neighbour:
                                        ' position restored, tile re-enabled, handler left.
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        triangle46_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Occupancy check: a placed tile with an even suffix 2, 4 or 6 at exactly this position
        ' means the slot is taken. triangle46_4 has suffix 4 and is disabled after a snap, so its
        ' own name is excluded. Odd-suffix tiles are not tested here.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                ' Leaving here skips the form and the counter, even though trg1
                                ' and the chiffre values were already set during this call.
                                triangle46_4.Enabled = True
                                triangle46_4.Top = triangle46_1.Top
                                triangle46_4.Left = triangle46_1.Left
                                triangle46_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' A new calculseul form is created and shown for each accepted drop in the first attempt.
        ' Its labels are filled after Show.
        If trg1 = 1 Then
            Dim calculseul As New calculseul()
            calculseul.Show()
            ' operation picks the sign. With 1 ("+") the anchor's number comes first; 2 ("-") and
            ' 4 (":") put the larger number first; 3 ("x") picks the order at random. Any other
            ' value leaves row 1's operands and sign untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger first: with 2 and 6 the row reads 6 - 2. With equal numbers the Else
                ' branch runs and chiffre1g comes first.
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
                ' Rnd returns a value in [0, 1), so (3 - 1) * Rnd() + 1 lies in [1, 3) and Int
                ' gives 1 or 2 with equal odds. For example, 0.7 gives 2.4, so mul is 2 and
                ' chiffre1g comes first. Randomize reseeds from the system timer before each draw.
                mul = Int((3 - 1) * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller number.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same operator rules as row 1.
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
                    ' Each row draws its own random order, so in "x" mode the three rows can
                    ' differ in operand order.
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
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
            ' Row 3 is filled only when the upper neighbour matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its answer box, and the
            ' box is disabled so only rows with a real pair take input.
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
            ' The total box is blanked only when rows 2 and 3 are both missing. For example, trd1
            ' = 1 with trh1 = 0 still leaves total enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operand prefixes of every filled row are set to
            ' nombrechiffre & " x". For example, 3 gives "3 x" in m1 and m2, and in m3 to m6 only
            ' for rows that were filled.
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
        ' Second attempt, reached only if the first did not snap. The tile is placed 30 px left of
        ' a placed tile, with the same height limit and 10 px window. The anchor's "g" code (1 to
        ' 4) and number chiffre2g are paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 puts the target at Left
                                ' 170. A drop at Left 164, Top 104 gives offsets -6 and 4, so the
                                ' tile snaps to Left 170, Top 100.
                                If triangle46_4.Top - ctrl.Top <= 10 And triangle46_4.Top - ctrl.Top >= -10 And triangle46_4.Left - (ctrl.Left - 30) <= 10 And triangle46_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_4.Top = ctrl.Top
                                        triangle46_4.Left = ctrl.Left - 30
                                        triangle46_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch of the three
                                        ' placements, and this handler does not read it.
                                        gauche = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Second neighbour for this attempt: the placed tile exactly 30 px further left. Its
            ' "d" code must be 2 or 4, and chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This rejection restores the position and re-enables
                                            ' the tile that the snap above disabled.
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Third neighbour: the tile directly above, checked the same way as in the first
            ' attempt. It fills chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle46_4.Top - 53 = ctrl3.Top And triangle46_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Same occupancy check as in the first attempt. An even-suffix placed tile on the
            ' exact spot sends this tile home and ends the handler.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Form for the second attempt. Row 1 holds chiffre2g with chiffre1d, row 2 the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 chiffre4b with chiffre1h. The
            ' operator rules and "/" blanking match the first attempt.
            If trg2 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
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
                    mul = Int((3 - 1) * Rnd() + 1)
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
                ' Row 2 follows trd2, so a missing left neighbour leaves it for the "/" blanking
                ' below.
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
                        mul = Int((3 - 1) * Rnd() + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Blanking uses this attempt's own flags, trd2 and trh2, so the first attempt's
                ' zeroed flags have no effect here.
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
        ' Third attempt, reached only when neither side placement snapped. The tile goes 53 px
        ' below a placed tile in the same column, within 10 px each way, and the anchor's "b" code
        ' must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle46_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 158,
                                ' Left 197 give 158 - 100 - 53 = 5 and -3. The tile snaps to Top
                                ' 153, Left 200.
                                If triangle46_4.Top - ctrl.Top - 53 <= 10 And triangle46_4.Top - ctrl.Top - 53 >= -10 And triangle46_4.Left - ctrl.Left <= 10 And triangle46_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is the number above this tile, and row 1 pairs
                                        ' it with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle46_4.Top = ctrl.Top + 53
                                        triangle46_4.Left = ctrl.Left
                                        triangle46_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_4.Top = triangle46_1.Top
                                        triangle46_4.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Second neighbour: the placed tile exactly 30 px left on the new row, with a "d" code
            ' of 2 or 4. Its chiffre3d is paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_4.Left - 30 = ctrl2.Left And triangle46_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' In this attempt the third neighbour is on the right (30 px further, "g" code 1 to 4)
            ' instead of above, so row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_4.Left + 30 = ctrl3.Left And triangle46_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' This rejection restores and re-enables the tile, as
                                            ' in the other attempts.
                                            triangle46_4.Top = triangle46_1.Top
                                            triangle46_4.Left = triangle46_1.Left
                                            triangle46_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Occupancy check for the below placement, with the same exclusion of triangle46_4's
            ' own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_4.Top = ctrl4.Top And triangle46_4.Left = ctrl4.Left And ctrl4.Name <> "triangle46_4" Then
                                    triangle46_4.Enabled = True
                                    triangle46_4.Top = triangle46_1.Top
                                    triangle46_4.Left = triangle46_1.Left
                                    triangle46_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Form for the third attempt. Row 1 holds chiffre2b with chiffre1h, row 2 chiffre3d
            ' with chiffre1g, and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul()
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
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
                        mul = Int((3 - 1) * Rnd() + 1)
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
                ' Row 3 here follows trh3, the right-hand neighbour, unlike the upper-neighbour
                ' row 3 of the other two attempts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their answer boxes disabled, as before.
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
                ' The prefixes for rows 2 and 3 follow trd3 and trh3 of this attempt only.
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
        ' No attempt snapped, so the tile returns to triangle46_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_4.Top = triangle46_1.Top
            triangle46_4.Left = triangle46_1.Left
        End If
        ' Each later attempt runs only while the earlier flags are 0, so at most one trgN is 1.
        ' The counter therefore rises by exactly one per accepted drop, and compteur shows the
        ' running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
