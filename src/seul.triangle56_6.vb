' Handles a mouse release on the triangle56_6 tile in Panel1 by trying to lock it against a tile
' already placed there (a disabled control) and then building up to three arithmetic lines in a
' new calculseul window. Three anchor cases are tried in turn: a placed tile about 30 px to the
' left, then one about 30 px to the right, then one about 53 px above. Each later case runs only
' when the earlier ones found nothing, so at most one calculseul window opens per release. Once an
' anchor is found, the tile snaps to the exact offset and is disabled, and two exact-offset scans
' read the other neighbours' values by setting couleur1 or chiffre before calling couleur_triangle
' or chiffrage, then reading couleur or chiffred, chiffreg or chiffreb. A neighbour with the wrong
' couleur, or an even-numbered placed tile at the same spot, sends the tile back to triangle56_1's
' position and ends the handler. A successful placement increments compteurtriangle.
Partial Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is compared with 2 and then with 1. Any other button value skips both branches,
    ''' leaves _mouseDown as it was and goes straight to the placement checks.
    ''' </summary>
    Private Sub triangle56_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_6.MouseUpEvent

        ' recal is only assigned inside one of the three placement branches. Every early exit, and
        ' a drop with no anchor, leaves it unused. Each New opens a separate calculseul window,
        ' and the handler keeps no reference to it after returning.
        Dim recal As calculseul

        ' A right-click hides this tile and shows triangle56_1 in front of it. The matching below
        ' does not run for triangle56_6 afterwards.
        If e.button = 2 Then
            triangle56_6.Visible = False
            triangle56_1.Visible = True
            triangle56_1.BringToFront()
            ' Leaving here skips the flag reset below, so the trg, trd and trh values from the
            ' previous release stay as they were until the next left or other-button release.
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is not declared in this handler. Only a left-button release clears it
            ' here.
            _mouseDown = False
        End If

        '2éme LOOP

trg1 = 0
' These nine flags are not local. Without this reset, a 1 left by an earlier release would make
' the trg1, trg2 or trg3 branches below open a window with stale neighbour values. In each case,
' trg marks the anchor, trd the second neighbour and trh the third.
trd1 = 0
trh1 = 0
trg2 = 0
trd2 = 0
trh2 = 0
trg3 = 0
trd3 = 0
trh3 = 0

        ' These are this tile's own three values. 3 is paired with the value read from a
        ' neighbour's d-suffixed name, 2 with a g-suffixed one and 4 with a b-suffixed one. For
        ' example, with operation 1 and a left anchor whose chiffred is 5, the first line becomes
        ' 5 + 3.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 4

        ' Case 1 looks for a placed tile to the left. Only suffixes 1, 3 and 5 are built, for
        ' indexes 1 to 61, giving 183 names, and each name is compared with every control in
        ' Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built as text and matched against Control.Name, so a control missing
                ' from Panel1 simply never matches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' A control counts only if it is disabled. The dragged tile must also sit
                        ' higher than one tile height (triangle1_1.Height) above socle1's top. If
                        ' it was dropped lower, no anchor can match in any of the three cases and
                        ' the tile ends up back at triangle56_1.
                        If ctrl.Enabled = False And triangle56_6.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, which is why couleur1 has
                            ' to be assigned first.
                            couleur_triangle()

                            ' The drop is accepted within 10 px on both axes of the point 30 px
                            ' right of the control. For example, a control at Left 100, Top 200
                            ' and a drop at Left 135, Top 205 give differences of 5 and 5, so the
                            ' tile is taken.
                            If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left + 30) <= 10 And triangle56_6.Left - (ctrl.Left + 30) >= -10 Then


                                ' Any couleur from 1 to 4 accepts a left anchor. Any other value
                                ' sends the tile back.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                    ' chiffred is read right after chiffrage runs with chiffre set
                                    ' to the same d-suffixed name used for couleur1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap matters: the later neighbour scans use exact
                                    ' equality on Top and Left, which only hold once the tile sits
                                    ' on the exact offset.
                                    triangle56_6.Top = ctrl.Top
                                    triangle56_6.Left = ctrl.Left + 30


                                    ' A disabled tile is what every scan here treats as placed, so
                                    ' undo paths taken after this point must set Enabled back to
                                    ' True.
                                    triangle56_6.Enabled = False
                                    ' The scan does not stop here. A later odd-numbered placed
                                    ' tile within 10 px of the new snapped position is tested too,
                                    ' and can overwrite chiffre2d or send the tile back.
                                    trg1 = 1


                                Else
                                    ' The scan order (a ascending, then b) decides which nearby
                                    ' tile is tested first. The first one whose couleur fails ends
                                    ' the handler, even if another nearby tile would have matched.
                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left

                                    Exit Sub
                                End If
                            End If

                        End If


                    End If


                Next

            Next

        Next


        '3éme LOOP

        If trg1 = 1 Then
            ' This pass finds the second neighbour in case 1: a placed odd-numbered tile exactly
            ' 30 px to the right with the same Top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the g-suffixed name is used, because this neighbour touches
                                ' the tile from the other side of the anchor.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If (triangle56_6.Left + 30) = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                    ' Only couleur 2 or 4 is accepted for this neighbour, whereas
                                    ' the anchor accepted 1 to 4.
                                    If couleur = 2 Or couleur = 4 Then 'triangle ok
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d (2) on the
                                        ' second line.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' The tile was disabled when it snapped, so this return
                                        ' path re-enables it. The handler then ends without a
                                        ' calculseul window or a counter change, even though trg1
                                        ' is already 1.
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If


                    Next

                Next

            Next
        End If


        ' This pass finds the third neighbour in case 1: a placed tile whose Top is exactly 53
        ' less and whose Left is equal. For example, a tile at Top 253 looks for a control at Top
        ' 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                    ' Only couleur 3 or 4 is accepted for the tile above.
                                    If couleur = 3 Or couleur = 4 Then 'triangle ok
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h (4) on the
                                        ' third line.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left
                                        triangle56_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next
        End If


        '6eme loop

        For h = 1 To 61
            ' This overlap check uses the even suffixes 2, 4 and 6. This tile's own name ends in
            ' _6, which is why it is excluded by name. The check runs whether or not an anchor was
            ' found, and it runs before any window opens.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact equality is enough because a matching tile would sit at the
                            ' very same snapped coordinates.
                            If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then

                                ' Enabled is set both before and after the move. Either way the
                                ' tile ends enabled at triangle56_1's position.
                                triangle56_6.Enabled = True

                                triangle56_6.Top = triangle56_1.Top
                                triangle56_6.Left = triangle56_1.Left
                                triangle56_6.Enabled = True


                                ' Leaving here means no calculseul window and no increment of
                                ' compteurtriangle for this release.
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next


        '7eme LOOP


        If trg1 = 1 Then
            ' A successful case-1 placement opens a new calculseul window, enables Timer2 and sets
            ' valide to "1". The other two cases repeat these same three steps.
            recal = New calculseul
            recal.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation 1 to 4 select the signs +, -, x and :. Any other value leaves chiffre1,
            ' chiffre2 and signe1 unset by this handler.
            If operation = 1 Then

                recal.chiffre1.Text = chiffre2d
                recal.chiffre2.Text = chiffre1g
                recal.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' The larger operand goes first. For example, chiffre2d 1 with chiffre1g 3 gives
                ' "3 - 1". Equal values take the Else branch, which puts the tile's own value
                ' first.
                If chiffre2d > chiffre1g Then
                    recal.chiffre1.Text = chiffre2d
                    recal.chiffre2.Text = chiffre1g
                Else
                    recal.chiffre1.Text = chiffre1g
                    recal.chiffre2.Text = chiffre2d
                End If
                recal.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns values from 0 up to but not including 1, so mul is always 1 or 2.
                ' For example, Rnd 0.7 gives Int(2.4) = 2, which puts the tile's own value first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    recal.chiffre1.Text = chiffre2d
                    recal.chiffre2.Text = chiffre1g
                Else
                    recal.chiffre1.Text = chiffre1g
                    recal.chiffre2.Text = chiffre2d
                End If
                recal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    recal.chiffre1.Text = chiffre2d
                    recal.chiffre2.Text = chiffre1g
                Else
                    recal.chiffre1.Text = chiffre1g
                    recal.chiffre2.Text = chiffre2d
                End If

                recal.signe1.Text = ":"
            End If
            ' The second line is filled only when the right-hand neighbour was found. It pairs
            ' chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    recal.chiffre3.Text = chiffre3g
                    recal.chiffre4.Text = chiffre1d
                    recal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        recal.chiffre3.Text = chiffre3g
                        recal.chiffre4.Text = chiffre1d
                    Else
                        recal.chiffre3.Text = chiffre1d
                        recal.chiffre4.Text = chiffre3g
                    End If
                    recal.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        recal.chiffre3.Text = chiffre3g
                        recal.chiffre4.Text = chiffre1d
                    Else
                        recal.chiffre3.Text = chiffre1d
                        recal.chiffre4.Text = chiffre3g
                    End If
                    recal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        recal.chiffre3.Text = chiffre3g
                        recal.chiffre4.Text = chiffre1d
                    Else
                        recal.chiffre3.Text = chiffre1d
                        recal.chiffre4.Text = chiffre3g
                    End If

                    recal.signe2.Text = ":"
                End If
            End If
            ' The third line is filled only when the tile above was found. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    recal.chiffre5.Text = chiffre4b
                    recal.chiffre6.Text = chiffre1h
                    recal.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        recal.chiffre5.Text = chiffre4b
                        recal.chiffre6.Text = chiffre1h
                    Else
                        recal.chiffre5.Text = chiffre1h
                        recal.chiffre6.Text = chiffre4b
                    End If
                    recal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        recal.chiffre5.Text = chiffre4b
                        recal.chiffre6.Text = chiffre1h
                    Else
                        recal.chiffre5.Text = chiffre1h
                        recal.chiffre6.Text = chiffre4b
                    End If
                    recal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        recal.chiffre5.Text = chiffre4b
                        recal.chiffre6.Text = chiffre1h
                    Else
                        recal.chiffre5.Text = chiffre1h
                        recal.chiffre6.Text = chiffre4b
                    End If

                    recal.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour turns its line into "/" placeholders and disables the matching
            ' result field.
            If trd1 = 0 Then
                recal.chiffre3.Text = "/"
                recal.chiffre4.Text = "/"
                recal.resultat2.Text = "/"
                recal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                recal.chiffre5.Text = "/"
                recal.chiffre6.Text = "/"
                recal.resultat3.Text = "/"
                recal.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra lines are missing, so a lone first line has
            ' no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                recal.total.Text = "/"
                recal.total.Enabled = False
            End If

            ' With chiffremultiple at 1, each operand label of a present line gets nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". Missing lines keep their
            ' m labels untouched.
            If chiffremultiple = 1 Then
                recal.m1.Text = nombrechiffre & " x"
                recal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    recal.m3.Text = nombrechiffre & " x"
                    recal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    recal.m5.Text = nombrechiffre & " x"
                    recal.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' Case 2 runs only when case 1 found no anchor, and looks for a placed tile to the right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_6.Top < (socle1.Top - triangle1_1.Height) Then

                                ' This case reads the anchor's g-suffixed name, because the tile
                                ' touches the anchor's left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point is 30 px left of the control. For example, a
                                ' control at Left 300 and a drop at Left 262 give 262 - 270 = -8,
                                ' which is within range, so the tile snaps to 270.
                                If triangle56_6.Top - ctrl.Top <= 10 And triangle56_6.Top - ctrl.Top >= -10 And triangle56_6.Left - (ctrl.Left - 30) <= 10 And triangle56_6.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Only couleur 2 or 4 accepts a right anchor, matching the
                                    ' rule used for right-hand neighbours in case 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is later paired with chiffre1d (2) on the
                                        ' first line.
                                        chiffre2g = chiffreg
                                        triangle56_6.Top = ctrl.Top
                                        triangle56_6.Left = ctrl.Left - 30


                                        triangle56_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If


                    Next

                Next

            Next

            '3eme LOOP (gauche)
            If trg2 = 1 Then
                ' This pass finds the second neighbour in case 2: a placed tile exactly 30 px to
                ' the left with the same Top, read through its d-suffixed name.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If (triangle56_6.Left - 30) = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then
                                        ' Any couleur from 1 to 4 is accepted on the left, as for
                                        ' the case-1 anchor.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'triangle ok
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g (3).
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            ' The re-enable is needed because the tile was
                                            ' disabled when it snapped to the right anchor.
                                            triangle56_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If

            'LOOP GAUCHE TROISIEME signe (triangle du bas)
            If trg2 = 1 Then
                ' The tile above is found with the same rule as in case 1, and its value again
                ' lands in chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle56_6.Top - 53 = ctrl3.Top And triangle56_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'triangle ok
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next

                Next
            End If

            'loop gauche quatrieme

            For h = 1 To 61
                ' This overlap check runs whenever case 1 failed, even if case 2 found no anchor
                ' either.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then

                                    triangle56_6.Enabled = True

                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True


                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' 6eme LOOP GAUCHE

            If trg2 = 1 Then
                ' This window pairs chiffre2g with chiffre1d (2), chiffre3d with chiffre1g (3) and
                ' chiffre4b with chiffre1h (4).
                recal = New calculseul
                recal.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    recal.chiffre1.Text = chiffre2g
                    recal.chiffre2.Text = chiffre1d
                    recal.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger-first rule applies. For example, chiffre2g 6 with chiffre1d 2
                    ' gives "6 - 2".
                    If chiffre2g > chiffre1d Then
                        recal.chiffre1.Text = chiffre2g
                        recal.chiffre2.Text = chiffre1d
                    Else
                        recal.chiffre1.Text = chiffre1d
                        recal.chiffre2.Text = chiffre2g
                    End If

                    recal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' As in case 1, mul is 1 or 2 and only decides which operand is shown first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        recal.chiffre1.Text = chiffre2g
                        recal.chiffre2.Text = chiffre1d
                    Else
                        recal.chiffre1.Text = chiffre1d
                        recal.chiffre2.Text = chiffre2g
                    End If

                    recal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        recal.chiffre1.Text = chiffre2g
                        recal.chiffre2.Text = chiffre1d
                    Else
                        recal.chiffre1.Text = chiffre1d
                        recal.chiffre2.Text = chiffre2g
                    End If

                    recal.signe1.Text = ":"
                End If
                ' The second line exists only when the left-hand neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        recal.chiffre3.Text = chiffre3d
                        recal.chiffre4.Text = chiffre1g
                        recal.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = ":"
                    End If
                End If

                ' The third line exists only when the tile above was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        recal.chiffre5.Text = chiffre4b
                        recal.chiffre6.Text = chiffre1h
                        recal.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            recal.chiffre5.Text = chiffre4b
                            recal.chiffre6.Text = chiffre1h
                        Else
                            recal.chiffre5.Text = chiffre1h
                            recal.chiffre6.Text = chiffre4b
                        End If
                        recal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            recal.chiffre5.Text = chiffre4b
                            recal.chiffre6.Text = chiffre1h
                        Else
                            recal.chiffre5.Text = chiffre1h
                            recal.chiffre6.Text = chiffre4b
                        End If
                        recal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            recal.chiffre5.Text = chiffre4b
                            recal.chiffre6.Text = chiffre1h
                        Else
                            recal.chiffre5.Text = chiffre1h
                            recal.chiffre6.Text = chiffre4b
                        End If

                        recal.signe3.Text = ":"
                    End If
                End If

                ' Missing lines are blanked with "/" exactly as in case 1, but keyed on the case-2
                ' flags.
                If trd2 = 0 Then
                    recal.chiffre3.Text = "/"
                    recal.chiffre4.Text = "/"
                    recal.resultat2.Text = "/"
                    recal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    recal.chiffre5.Text = "/"
                    recal.chiffre6.Text = "/"
                    recal.resultat3.Text = "/"
                    recal.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    recal.total.Text = "/"
                    recal.total.Enabled = False
                End If

                ' The multiplier labels follow the case-2 flags, so only present lines get them.
                If chiffremultiple = 1 Then
                    recal.m1.Text = nombrechiffre & " x"
                    recal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        recal.m3.Text = nombrechiffre & " x"
                        recal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        recal.m5.Text = nombrechiffre & " x"
                        recal.m6.Text = nombrechiffre & " x"

                    End If
                End If


            End If

        End If


        '8eme LOOP (disjonction pour atteindre la partir inférieure)


        If trg1 = 0 And trg2 = 0 Then

            ' Case 3 runs only when neither side anchor matched, and looks for a placed tile about
            ' 53 px above.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls


                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies here as in the other
                            ' two cases.
                            If ctrl.Enabled = False And triangle56_6.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a control at Top 100, Left 60 and a drop at Top
                                ' 160, Left 55 give 160 - 100 - 53 = 7 and 55 - 60 = -5. Both are
                                ' within 10, so the tile snaps to Top 153, Left 60.
                                If triangle56_6.Top - ctrl.Top - 53 <= 10 And triangle56_6.Top - ctrl.Top - 53 >= -10 And triangle56_6.Left - ctrl.Left <= 10 And triangle56_6.Left - ctrl.Left >= -10 Then


                                    ' As for the tile above in the other cases, only couleur 3 or
                                    ' 4 is accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is later paired with chiffre1h (4) on the
                                        ' first line.
                                        chiffre2b = chiffreb
                                        triangle56_6.Top = ctrl.Top + 53
                                        triangle56_6.Left = ctrl.Left


                                        triangle56_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle56_6.Top = triangle56_1.Top
                                        triangle56_6.Left = triangle56_1.Left

                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If


                    Next

                Next

            Next

            '9eme LOOP
            If trg3 = 1 Then
                ' This pass finds the second neighbour in case 3: exactly 30 px to the left, read
                ' through its d-suffixed name, with any couleur from 1 to 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle56_6.Left - 30) = ctrl2.Left And triangle56_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'triangle ok
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g (3).
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If


                        Next

                    Next

                Next


            End If


            ' In this case the third line comes from a right-hand neighbour exactly 30 px away,
            ' not from a tile above. It is read through the g-suffixed name and needs couleur 2 or
            ' 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle56_6.Left + 30) = ctrl3.Left And triangle56_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'triangle ok
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is later paired with chiffre1d (2).
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle56_6.Top = triangle56_1.Top
                                            triangle56_6.Left = triangle56_1.Left
                                            triangle56_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' This overlap check runs only when neither case 1 nor case 2 found an anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_6.Top = ctrl4.Top And triangle56_6.Left = ctrl4.Left And ctrl4.Name <> "triangle56_6" Then

                                    triangle56_6.Enabled = True

                                    triangle56_6.Top = triangle56_1.Top
                                    triangle56_6.Left = triangle56_1.Left
                                    triangle56_6.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            'Loop d'affichage de la ligne 6 (ligne inférieure - resultat)
            If trg3 = 1 Then
                ' This window pairs chiffre2b with chiffre1h (4), chiffre3d with chiffre1g (3) and
                ' chiffre4g with chiffre1d (2).
                recal = New calculseul
                recal.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then

                    recal.chiffre1.Text = chiffre2b
                    recal.chiffre2.Text = chiffre1h
                    recal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: chiffre2b 2 with chiffre1h 4 gives "4 - 2".
                    If chiffre2b > chiffre1h Then
                        recal.chiffre1.Text = chiffre2b
                        recal.chiffre2.Text = chiffre1h
                    Else
                        recal.chiffre1.Text = chiffre1h
                        recal.chiffre2.Text = chiffre2b
                    End If

                    recal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        recal.chiffre1.Text = chiffre2b
                        recal.chiffre2.Text = chiffre1h
                    Else
                        recal.chiffre1.Text = chiffre1h
                        recal.chiffre2.Text = chiffre2b
                    End If

                    recal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        recal.chiffre1.Text = chiffre2b
                        recal.chiffre2.Text = chiffre1h
                    Else
                        recal.chiffre1.Text = chiffre1h
                        recal.chiffre2.Text = chiffre2b
                    End If

                    recal.signe1.Text = ":"
                End If

                ' The second line exists only when the left-hand neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        recal.chiffre3.Text = chiffre3d
                        recal.chiffre4.Text = chiffre1g
                        recal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            recal.chiffre3.Text = chiffre3d
                            recal.chiffre4.Text = chiffre1g
                        Else
                            recal.chiffre3.Text = chiffre1g
                            recal.chiffre4.Text = chiffre3d
                        End If

                        recal.signe2.Text = ":"
                    End If
                End If


                ' The third line uses chiffre5, chiffre6 and signe3, even though in this case it
                ' holds the right-hand neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        recal.chiffre5.Text = chiffre4g
                        recal.chiffre6.Text = chiffre1d
                        recal.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            recal.chiffre5.Text = chiffre4g
                            recal.chiffre6.Text = chiffre1d
                        Else
                            recal.chiffre5.Text = chiffre1d
                            recal.chiffre6.Text = chiffre4g
                        End If
                        recal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            recal.chiffre5.Text = chiffre4g
                            recal.chiffre6.Text = chiffre1d
                        Else
                            recal.chiffre5.Text = chiffre1d
                            recal.chiffre6.Text = chiffre4g
                        End If
                        recal.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            recal.chiffre5.Text = chiffre4g
                            recal.chiffre6.Text = chiffre1d
                        Else
                            recal.chiffre5.Text = chiffre1d
                            recal.chiffre6.Text = chiffre4g
                        End If

                        recal.signe3.Text = ":"
                    End If
                End If
                ' Missing lines are blanked with "/" and their result fields disabled, keyed on
                ' the case-3 flags.
                If trd3 = 0 Then
                    recal.chiffre3.Text = "/"
                    recal.chiffre4.Text = "/"
                    recal.resultat2.Text = "/"
                    recal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    recal.chiffre5.Text = "/"
                    recal.chiffre6.Text = "/"
                    recal.resultat3.Text = "/"
                    recal.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    recal.total.Text = "/"
                    recal.total.Enabled = False
                End If

                ' The multiplier labels follow the case-3 flags, so only present lines get them.
                If chiffremultiple = 1 Then
                    recal.m1.Text = nombrechiffre & " x"
                    recal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        recal.m3.Text = nombrechiffre & " x"
                        recal.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        recal.m5.Text = nombrechiffre & " x"
                        recal.m6.Text = nombrechiffre & " x"

                    End If
                End If


            End If


        End If


        ' With no anchor in any case, the tile simply returns to triangle56_1's position. Its
        ' Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_6.Top = triangle56_1.Top
            triangle56_6.Left = triangle56_1.Left

        End If

        ' The counter grows by exactly 1 for each release that found an anchor, whatever the
        ' number of extra lines, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
