' Handles the mouse release on the tile triangle47_4. The tile is either swapped for triangle47_5,
' or the code tries to drop it against a tile already fixed in Panel1. Up to three drop attempts
' run in a fixed order: beside the right of a tile, beside its left, then beneath it. Each later
' attempt runs only while the flags of the earlier ones (trg1, trg2, trg3) are still zero. An
' attempt snaps the tile, checks its neighbours through the shared couleur1/couleur and chiffre
' values set around calls to couleur_triangle and chiffrage, rejects a spot already held by an
' even-numbered tile, and opens a calculseul window filled with number pairs and the sign chosen
' by operation. A drop that passes every check increases compteurtriangle, while a refused drop
' sends the tile back to triangle47_1's position.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle47_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_4.MouseUpEvent
        ' The right button (2) hides this tile and brings triangle47_5 to the front. The drop checks
        ' that follow do not work on triangle47_4.
        If e.button = 2 Then
            triangle47_4.Visible = False
            triangle47_5.Visible = True
            triangle47_5.BringToFront()
            Exit Sub
        End If

        ' A left-button release ends the drag by clearing _MouseDown. Other buttons leave it
        ' unchanged but still run every drop check below.
        If e.button = 1 Then
            _MouseDown = False
        End If
        ' All nine flags are cleared on each release so values from an earlier drop cannot skip an
        ' attempt or fill a row. trgN is set when attempt N snapped the tile, and trdN and trhN
        ' are set when that attempt's two neighbour checks matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own three numbers are fixed here as 3, 2 and 7. Each row of the calculation
        ' window pairs one of them with a number read from the touching side of a neighbour.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7


        'triangle à gauche

        For a = 1 To 61

            ' Only names ending in _1, _3 or _5 are tried as snap targets, so triangle47_4 (ending
            ' in _4) never matches itself. Each of the 61 x 3 names is found by scanning every
            ' control in Panel1.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only tiles already fixed (Enabled = False) count. They count only while
                        ' triangle47_4 sits higher than socle1.Top minus the height of
                        ' triangle1_1; a release lower than that skips this snap scan.
                        If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the leading "triangle", so triangle12_3
                            ' gives couleur1 = coul12_3d. couleur is read right after
                            ' couleur_triangle runs, so couleur1 must be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 on each axis around the point 30 to the
                            ' right of the target. With the target at Left 100, a release at Left
                            ' 133 gives 133 - 130 = 3 and snaps; a release at Left 141 gives 11
                            ' and does not.
                            If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left + 30) <= 10 And triangle47_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this drop. couleur is recomputed for
                                ' every fixed tile in the scan, but only a tile whose position
                                ' matched reaches this test.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' chiffre is set before chiffrage() and chiffred is read after
                                    ' it, so the number paired with this tile's 3 comes from the
                                    ' target's name. The tile is then moved exactly onto the
                                    ' computed point and disabled, so later scans, which look only
                                    ' at disabled tiles, treat it as placed.
                                    triangle47_4.Top = ctrl.Top
                                    triangle47_4.Left = ctrl.Left + 30
                                    triangle47_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A matching position with a refused couleur sends the tile
                                    ' back to triangle47_1's position and ends the handler. No
                                    ' later attempt runs, no window opens and the counter does not
                                    ' change.
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        'triangle du dessous trg-trdh


        'triangle du dessous trg-trdh


        If trg1 = 1 Then

            ' The neighbour checks run only after a snap and compare positions exactly rather than
            ' with the tolerance. This works because the snap has just copied Top and Left from a
            ' fixed tile.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is read on its "g" side, so couleur1 is
                                ' rebuilt with that suffix before couleur_triangle runs again and
                                ' overwrites couleur.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour counts on the right when its Left is exactly 30 more
                                ' and its Top is equal.
                                If (triangle47_4.Left + 30) = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted here. Any other value
                                    ' undoes the drop, re-enables the tile so it can be dragged
                                    ' again, and exits.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If




        '-------------------------------------------------
        If trg1 = 1 Then

            ' This check looks for a fixed tile directly above, read on its "b" side, with the
            ' same undo-and-exit on refusal.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The test is exact: the tile above must sit 53 higher at the same
                                ' Left. For example, with triangle47_4 snapped to Top 253, Left
                                ' 130, a fixed tile at Top 200, Left 130 matches.
                                If (triangle47_4.Top - 53) = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                    ' Only couleur 1 or 4 is accepted for the tile above, a
                                    ' narrower set than for the right-hand neighbour.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check scans even-numbered names (_2, _4, _6) for a fixed tile at exactly the
        ' new position. The name test stops triangle47_4, now disabled, from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' On overlap the tile is re-enabled and sent back before any window
                            ' opens. trg1 stays 1, but Exit Sub also skips the counter.
                            If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                triangle47_4.Enabled = True
                                triangle47_4.Top = triangle47_1.Top
                                triangle47_4.Left = triangle47_1.Left
                                triangle47_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '---------------------------------------------
        'calcul seul
        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful drop, and its
            ' fields are filled after Show. Row 1 always pairs chiffre2d with this tile's
            ' chiffre1g.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign for every row: 1 gives +, 2 gives -, 3 gives x and 4
            ' gives :. Any other value leaves the filled rows' numbers and signs as calculseul
            ' created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and :, whichever value compares greater is placed first, and on a tie the
                ' Else branch puts this tile's own number first. With chiffre2d = 5 and chiffre1g
                ' = 3 the row reads 5 - 3.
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
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is always 1 or 2 and either
                ' order can appear. For example, Rnd = 0.7 gives Int(2.4) = 2, which takes the
                ' Else order. Randomize reseeds from the system timer before each draw.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d (2) under the same ordering rules
            ' as row 1.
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
            ' Row 3 pairs the number of the tile above, chiffre4b, with chiffre1h (7) in the same
            ' way.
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


            ' A row without a neighbour shows "/" in its numbers and answer, and its answer box is
            ' disabled so nothing can be typed there.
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


            ' With neither neighbour only row 1 remains, so the total box is also marked "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the factor labels show nombrechiffre followed by " x",
            ' but only for rows that were filled. m1 and m2 always get the label because row 1
            ' always exists at this point.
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


        '--------------------------------------------------------

        '-----------------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------


        'triangle du dessous trg-trdh2
        If trg1 = 0 Then
            ' This second attempt is reached only when the first did not snap. The same scan now
            ' looks for a spot 30 to the left of a fixed odd-numbered tile, reads that tile's "g"
            ' side and accepts couleur 1 to 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is again 10 on each axis, here around ctrl.Left -
                                ' 30. For a target at Left 100, a release at Left 75 gives 75 - 70
                                ' = 5 and snaps to Left 70.
                                If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left - 30) <= 10 And triangle47_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_4.Top = ctrl.Top
                                        triangle47_4.Left = ctrl.Left - 30
                                        triangle47_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            'triangle du dessous trg-trdh

            'triangle du dessous trg-trdh

            If trg2 = 1 Then

                ' The side neighbour here is a fixed tile exactly 30 further left at the same Top.
                ' It is read on its "d" side and accepted only for couleur 2 or 4.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle47_4.Left - 30) = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If




            '-------------------------------------------------
            If trg2 = 1 Then

                ' The tile directly above is checked as in the first attempt, with the "b" suffix
                ' and couleur 1 or 4. Its number also goes into chiffre4b.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle47_4.Top - 53) = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rule applies as after the first attempt: an even-numbered fixed
            ' tile at the exact new spot sends this tile back and exits before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            '---------------------------------------------
            If trg2 = 1 Then
                'calcul seul
                Dim calcul As New calculseul
                ' The rows pair chiffre2g with chiffre1d (2), chiffre3d with chiffre1g (3), and
                ' chiffre4b with chiffre1h (7). They use the same sign, ordering and random-order
                ' rules as the first attempt.
                calcul.Show()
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


                ' Missing neighbours mark their rows with "/" and disable their answers, and the
                ' total as well when both are missing, driven by trd2 and trh2.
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

                ' The factor labels follow the same rule as in the first attempt, driven by trd2
                ' and trh2.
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


            '--------------------------------------------------------
        End If

        'triangle du dessous trg3-trdh3
        If trg1 = 0 And trg2 = 0 Then

            ' This third attempt runs only when neither side snap happened. It places the tile
            ' beneath a fixed odd-numbered tile, reads that tile's "b" side and requires couleur 1
            ' or 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target point is 53 below ctrl.Top at the same Left, with a
                                ' tolerance of 10. For a target at Top 200, a release at Top 258
                                ' gives 258 - 200 - 53 = 5 and snaps to Top 253.
                                If triangle47_4.Top - ctrl.Top - 53 <= 10 And triangle47_4.Top - ctrl.Top - 53 >= -10 And triangle47_4.Left - ctrl.Left <= 10 And triangle47_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_4.Top = ctrl.Top + 53
                                        triangle47_4.Left = ctrl.Left
                                        triangle47_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

            'triangle du dessous trg-trdh

            'triangle du dessous trg-trdh

            If trg3 = 1 Then

                ' Neighbours of the placed tile are looked for first at Left - 30 (its "d" side,
                ' couleur 2 or 4). The second check, at Left + 30, fills trh3 and chiffre4g, so
                ' row 3 of this window holds a side pairing.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle47_4.Left - 30) = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If




            '-------------------------------------------------
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-hand neighbour is read on its "g" side and
                                    ' accepted for any couleur from 1 to 4, as in the first
                                    ' attempt.
                                    If (triangle47_4.Left + 30) = ctrl3.Left And triangle47_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same even-numbered overlap check runs, exiting with the tile sent back and
            ' re-enabled.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '---------------------------------------------
            If trg3 = 1 Then
                'calcul seul
                Dim calcul As New calculseul
                ' Row 1 pairs the number of the tile above, chiffre2b, with chiffre1h (7). Row 2
                ' pairs chiffre3d with chiffre1g (3), and row 3 pairs chiffre4g with chiffre1d
                ' (2).
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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

                ' Row 2 uses the left-hand neighbour found in this attempt, with the same sign and
                ' ordering rules.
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
                ' Row 3 uses the right-hand neighbour stored in chiffre4g against this tile's
                ' chiffre1d.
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


                ' Rows without a neighbour get "/" and disabled answers, and the total too when
                ' both are missing, driven by trd3 and trh3.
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


                ' The factor labels are set only for rows that were filled, as in the other
                ' attempts.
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



            '--------------------------------------------------------
        End If

        ' When no attempt snapped, the tile returns to triangle47_1's position. A snap that was
        ' later refused or hit an overlap has already exited, so it never reaches this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_4.Top = triangle47_1.Top
            triangle47_4.Left = triangle47_1.Left
        End If


        ' The counter grows by one for each release that snapped and passed every check, since
        ' every refusal exits earlier. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
