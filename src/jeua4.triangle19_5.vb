' Handles the release of a drag on the triangle19_5 tile in Panel1. It tries to dock the tile
' against tiles already placed, checks that the touching edges share an allowed colour, and then
' opens a calculseul form with one arithmetic row per matched edge. Three docking modes are tried
' in a fixed order: to the right of an anchor, then to its left, then above it. A later mode runs
' only if no earlier one docked, so at most one of trg1, trg2 and trg3 ends at 1. Each mode snaps
' to a nearby anchor and then looks for exact neighbours 30 pixels across and 53 pixels below; a
' colour clash at any step sends the tile back to triangle19_2's position and ends the handler.
' Tiles are found by building names such as "triangle7_4" and scanning Panel1.Controls, and
' couleur1 and chiffre are set before couleur_triangle and chiffrage run.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every decision here is carried in form-level fields (the tr flags, the chiffre values,
    ''' couleur, operation), so the resets below have to run before any scan reads them.
    ''' </summary>
    Private Sub triangle19_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_5.MouseUpEvent

        ' Button 2 swaps this tile for triangle19_6 and brings that one to the front. Button 1
        ' ends the drag. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle19_5.Visible = False
            triangle19_6.Visible = True
            triangle19_6.BringToFront()
            Exit Sub
        End If

        ' A left release clears the drag flag. A button other than 1 or 2 still falls through to
        ' the placement checks below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' The nine flags are reset on each release because they outlive the call. trg1, trg2 and
        ' trg3 record which docking mode matched. The trd and trh flags record whether a second
        ' and third neighbour matched for that mode, and so whether rows two and three of the
        ' calculseul form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this tile's own g, d and b sides. Each is paired with the
        ' value read from a neighbour's touching side when the calculseul rows are built; in the
        ' first mode, for example, chiffre1g is paired with chiffre2d.
        chiffre1g = 2
        chiffre1d = 2
        chiffre1b = 9

        ' First mode: dock the tile to the right of a placed anchor. The anchors are only the
        ' even-suffixed names triangle1_2 to triangle61_6, so triangle19_5 is never its own
        ' anchor.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                ' Each generated name is matched by scanning every control in Panel1, so this
                ' search makes 183 full passes over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as already placed. An anchor must also sit higher
                        ' than socle1's top by more than one tile height, with triangle1_1 as the
                        ' height reference. The neighbour scans further down do not apply this
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle7_4 gives couleur1 = "coul7_4d". couleur is tested only
                            ' after couleur_triangle has run on that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The snap window is plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor, at the same top. Example: with the anchor at
                            ' Left 100, Top 200 and the tile released at Left 137, Top 195, the
                            ' offsets are 137 - 130 = 7 and 195 - 200 = -5. Both are inside the
                            ' window, so the tile moves to Left 130, Top 200.
                            If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left + 30) <= 10 And triangle19_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d side must have colour 3 or 4 in this mode. Any
                                ' other colour rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffrage is given the same name through chiffre, and its
                                    ' value is read from chiffred. That value is paired with
                                    ' chiffre1g in row one of the calculseul form.
                                    chiffre2d = chiffred


                                    triangle19_5.Top = ctrl.Top
                                    triangle19_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is how every scan
                                    ' in this handler recognises a placed tile. trg1 then switches
                                    ' on the neighbour checks and the calculseul form below.
                                    triangle19_5.Enabled = False

                                    trg1 = 1

                                Else
                                    ' On a colour clash the tile returns to triangle19_2's
                                    ' position. The handler ends before opening any form or
                                    ' updating the counter.
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If
                Next

            Next

        Next

        ' Second neighbour for the first mode: a placed tile exactly 30 pixels to the right at the
        ' same top. This uses strict equality, not the 10-pixel window used for the anchor.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle19_5.Left + 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then

                                    ' The neighbour's g side must show colour 1 or 4. Its value
                                    ' goes to chiffre3g for row two, and trd1 records that the row
                                    ' is in use.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' The snap above already disabled the tile, so a clash
                                        ' here must re-enable it as well as move it back, or it
                                        ' could not be dragged again.
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Third neighbour: a placed tile at the same Left and exactly 53 pixels lower. Its h side
        ' must show colour 2 or 4, and its value fills chiffre4h for row three.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        triangle19_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' This overlap guard runs whatever happened above. It scans the odd-suffixed tiles, the
        ' group triangle19_5 belongs to, and rejects the drop if a placed one sits at exactly the
        ' same Top and Left.
        For h = 1 To 61

            ' Step 2 from 1 visits the suffixes 1, 3 and 5.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from matching itself. After a snap it
                            ' is disabled and trivially sits at its own position.
                            If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                ' The tile is re-enabled and returned to triangle19_2's position.
                                ' Exiting here also skips the calculseul form and the counter,
                                ' even when trg1 was set.
                                triangle19_5.Enabled = True

                                triangle19_5.Top = triangle19_2.Top
                                triangle19_5.Left = triangle19_2.Left

                                triangle19_5.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next


        ' Builds the exercise form for the first mode. Each row pairs a neighbour's value with
        ' this tile's fixed value for the touching side: row one pairs chiffre2d with chiffre1g,
        ' row two pairs chiffre3g with chiffre1d, and row three pairs chiffre4h with chiffre1b.
        If trg1 = 1 Then

            ' A new calculseul instance is created for each accepted drop, so every dock opens its
            ' own window, and its labels are filled after it is shown.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the sign shown: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves row one's labels untouched here.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the difference is not negative.
                ' Example: chiffre2d = 5 and chiffre1g = 2 show 5 - 2, while chiffre2d = 1 shows 2
                ' - 1. Equal values take the Else branch, which reads the same either way.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Rnd returns a value in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, which picks at random which
                ' factor is shown first.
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

                ' Division also puts the larger value first, as subtraction does, so the first
                ' number shown is at least the second.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row two is filled only when the second neighbour matched. It follows the same
            ' operation rules and pairs chiffre3g with chiffre1d.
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

            ' Row three is filled when the tile below matched. It pairs chiffre4h with chiffre1b
            ' under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then


                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"


                End If

            End If

            ' A row without a neighbour shows "/" in both operands and in its result, and the
            ' result field is disabled so it takes no input.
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

            ' When only row one is in use, the total field is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the m labels beside each operand in use get nombrechiffre
            ' followed by " x"; for example, nombrechiffre = 10 shows "10 x". The labels of unused
            ' rows are not set.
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


        ' Second mode, tried only if the first did not dock: place the tile 30 pixels left of a
        ' placed anchor at the same top. It uses the same 10-pixel window and the same socle1
        ' limit.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor's g side is the touching one, so its colour must
                                ' be 1 or 4, and its value goes to chiffre2g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: with the anchor at Left 100, Top 200 and the tile
                                ' released at Left 64, Top 208, the offsets are 64 - 70 = -6 and
                                ' 8. Both are inside, so the tile snaps to Left 70, Top 200.
                                If triangle19_5.Top - ctrl.Top <= 10 And triangle19_5.Top - ctrl.Top >= -10 And triangle19_5.Left - (ctrl.Left - 30) <= 10 And triangle19_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle19_5.Top = ctrl.Top
                                        triangle19_5.Left = ctrl.Left - 30
                                        triangle19_5.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only by this mode within the handler
                                        ' and is not read here.
                                        gauche = 1

                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If
                    Next

                Next

            Next

            ' The second neighbour in this mode sits exactly 30 pixels to the left at the same
            ' top. Its d side must show colour 3 or 4, and its value fills chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If
            ' The tile directly below, 53 pixels lower, is handled as in the first mode, writing
            ' chiffre4h and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle19_5.Top + 53 = ctrl3.Top And triangle19_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If
            ' The overlap guard runs again, because this mode may have moved the tile after the
            ' first guard ran.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left

                                    triangle19_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Exercise form for the second mode. Row one pairs chiffre2g with chiffre1d, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4h with chiffre1b. The
            ' sign, ordering and random-order rules are the same as in the first mode.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.show()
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
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"


                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"

                    End If

                End If

                ' Unmatched rows and the total are blanked as in the first mode, now keyed on trd2
                ' and trh2.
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


        ' Third mode, tried only if neither side docked: place the tile 53 pixels above a placed
        ' anchor at the same Left. The anchor's h side is then the touching one and must show
        ' colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' The 53-pixel offset is folded into the vertical test. Example:
                                ' with the anchor at Left 130, Top 300 and the tile released at
                                ' Left 135, Top 250, the offsets are 250 - 300 + 53 = 3 and 135 -
                                ' 130 = 5. Both are inside, so the tile snaps to Top 247, Left
                                ' 130.
                                If triangle19_5.Top - ctrl.Top + 53 <= 10 And triangle19_5.Top - ctrl.Top + 53 >= -10 And triangle19_5.Left - ctrl.Left <= 10 And triangle19_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the value from the anchor's h side. It is
                                        ' paired with this tile's chiffre1b in row one of the
                                        ' form.
                                        chiffre2h = chiffreh


                                        triangle19_5.Top = ctrl.Top - 53
                                        triangle19_5.Left = ctrl.Left
                                        triangle19_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle19_5.Top = triangle19_2.Top
                                        triangle19_5.Left = triangle19_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Neighbour 30 pixels to the left at the same top. Its d side must show colour 3 or 4,
            ' and its value goes to chiffre3d for row two.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle19_5.Left - 30 = ctrl2.Left And triangle19_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Neighbour 30 pixels to the right at the same top. A g-side colour other than 1 or 4
            ' sends the tile back to triangle19_2's position, re-enabled, and ends the handler.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle19_5.Left + 30 = ctrl3.Left And triangle19_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle19_5.Top = triangle19_2.Top
                                            triangle19_5.Left = triangle19_2.Left
                                            triangle19_5.Enabled = True

                                            Exit Sub
                                        End If


                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The overlap guard runs again, now against the position chosen by the third mode.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle19_5.Top = ctrl4.Top And triangle19_5.Left = ctrl4.Left And ctrl4.Name <> "triangle19_5" Then
                                    triangle19_5.Enabled = True
                                    triangle19_5.Top = triangle19_2.Top
                                    triangle19_5.Left = triangle19_2.Left
                                    triangle19_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Exercise form for the third mode. Row one pairs chiffre2h with chiffre1b, row two
            ' pairs chiffre3d with chiffre1g when trd3 is 1, and row three pairs chiffre4h with
            ' chiffre1b when trh3 is 1.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then

                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then


                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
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


                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If


                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = ":"

                    End If

                End If


                ' Blank rows and the total follow trd3 and trh3 as in the other modes.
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

        ' A dock in any one mode adds one to the count shown on the compteur label. Colour clashes
        ' and overlaps leave earlier through Exit Sub, so they never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No anchor was within reach in any mode. The tile goes back to triangle19_2's position
        ' and stays enabled, since in this handler only a snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle19_5.Top = triangle19_2.Top
            triangle19_5.Left = triangle19_2.Left

        End If

    End Sub

End Class
