' Handles the mouse release on the triangle12_6 tile of the seul form: a right click swaps it for
' triangle12_1, and any other release tries to lock the tile against a tile already fixed on the
' board in Panel1. Three placements are tried in turn: to the right of a fixed tile, to its left,
' then below it. Each snaps within 10 pixels and is accepted only if couleur_triangle gives a
' matching colour code for the touching side. Once anchored, exact neighbours on the tile's other
' sides are looked up the same way, and the spot is checked against fixed even-numbered tiles. A
' new calculseul form then gets one exercise line per touching side, built from the form-level
' operation, chiffre and chiffremultiple fields. A refused drop puts the tile back at
' triangle12_1's position, and an accepted one raises compteurtriangle.
Partial Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler keeps nothing in locals. All flags, loop variables and operands are fields of
    ''' the form shared with couleur_triangle and chiffrage, so the order of calls below matters:
    ''' each couleur or chiffre value is read right after the call that follows the matching name
    ''' assignment.
    ''' </summary>
    Private Sub triangle12_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_6.MouseUpEvent

        ' Right click swaps this tile for triangle12_1. The handler leaves here, so the placement
        ' checks below do not run.
        If e.button = vbRightButton Then
            triangle12_6.Visible = False
            triangle12_1.Visible = True
            ' BringToFront keeps the swapped-in tile drawn above any sibling control it overlaps.
            triangle12_1.BringToFront()
            Exit Sub

        End If

        ' Clearing _mouseDown marks the end of a left-button drag; any other button leaves the
        ' field as it was.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' The nine flags are fields, so they are zeroed on each drop. trg1, trg2 and trg3 mark
        ' that placement 1, 2 or 3 anchored the tile. trdN and trhN mark that the same placement
        ' found a second and a third neighbour, and they decide how many exercise lines are
        ' filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the operands belonging to this tile, one per side. chiffre1g is paired with a
        ' neighbour's d number, chiffre1d with a g number and chiffre1h with a b number in every
        ' exercise built below.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3

        ' First placement: the tile sits just right of a fixed tile. Names triangle1_1 to
        ' triangle61_5 with odd suffixes 1, 3 and 5 are tried, and only disabled controls count.
        ' Enabled = False is the same mark this handler puts on a tile once it snaps.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For a = 12 and b = 3 the name is triangle12_3. The For Each then scans every
                ' control in Panel1 for that exact name, so each search costs 61 x 3 full passes
                ' over the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle And ctrl.Enabled = False Then
                        ' A drop counts only while the tile's top is above socle1 by more than one
                        ' tile height, using triangle1_1.Height as that height. This guard is
                        ' applied only in the three anchoring searches, not in the neighbour
                        ' searches.
                        If triangle12_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 removes the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur is read right
                            ' after couleur_triangle runs with that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is the snap test: a 10-pixel window each way around the spot 30
                            ' pixels right of ctrl. Example: ctrl at Left 200, Top 100 and the
                            ' tile dropped at Left 235, Top 95 gives differences 5 and -5, both
                            ' inside, so the tile moves to Left 230, Top 100.
                            If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left + 30) <= 10 And triangle12_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The fixed tile's d side must have code 1 or 4 for this placement
                                ' to be accepted.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read after chiffrage runs on the name in
                                    ' chiffre, and it is kept in chiffre2d for the first exercise
                                    ' line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle12_6.Top = ctrl.Top
                                    triangle12_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as fixed. The loops keep
                                    ' scanning after a match, and every later comparison uses the
                                    ' snapped position.
                                    triangle12_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a wrong colour the tile goes back to triangle12_1's
                                    ' location. The handler then stops, so neither of the other
                                    ' placements nor the counter is reached.
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '****************************************************************************************************

        If trg1 = 1 Then
            ' Second side of the first placement: a fixed odd tile exactly 30 pixels further right
            ' on the same row must have code 2 or 4 on its g side. There is no snap window here,
            ' so Left and Top must match exactly.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If triangle12_6.Left + 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' The right-hand neighbour's g number is kept in chiffre3g for
                                    ' the second exercise line, against chiffre1d.
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    ' A wrong code undoes the whole placement. The tile was
                                    ' disabled when it snapped, so it is moved home and enabled
                                    ' again before leaving.
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a fixed odd tile exactly 53 pixels above at the same Left must have code 3
        ' or 4 on its b side. Its number goes to chiffre4b for the third line, against chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()

                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle12_6.Top = triangle12_1.Top
                                    triangle12_6.Left = triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check: a fixed even-numbered tile (suffix 2, 4 or 6) already at this exact Top
        ' and Left means the spot is taken, and the tile is sent home. The name test skips
        ' triangle12_6 itself, because after snapping it is disabled and sits at its own position.
        ' This check runs whether or not the first placement anchored.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                        If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                            triangle12_6.Enabled = True
                            triangle12_6.Top = triangle12_1.Top
                            triangle12_6.Left = triangle12_1.Left
                            triangle12_6.Enabled = True
                            Exit Sub
                        End If

                    End If
                Next
            Next
        Next

        ' Each accepted drop gets its own new calculseul window. Timer2 is started and valide is
        ' set to "1" before the window's fields are filled.
        If trg1 = 1 Then
            Dim calcul3 As New calculseul()
            calcul3.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            '****************************************************************************************************
            'C'est là que se fait le calcul proprement dit !
            If operation = 1 Then
                ' With operation 1 the first line is written as chiffre2d + chiffre1g, in that
                ' fixed order.
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For operation 2 the value that compares greater is written first. With chiffre2d
                ' = 4 and chiffre1g = 1 the line reads 4 - 1. On a tie the Else branch puts
                ' chiffre1g first, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd gives a value from 0 up to but not including 1, so Int(2 * Rnd + 1) is 1 or
                ' 2 and picks which factor is written first. Randomize reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If

                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Operation 4 writes the greater-comparing value first and uses ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"
            End If
            ' The second line follows the same four-way pattern with chiffre3g against chiffre1d,
            ' but only when the right-hand neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre3.Text = chiffre3g
                    calcul3.chiffre4.Text = chiffre1d
                    calcul3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If

                    calcul3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul3.chiffre3.Text = chiffre3g
                        calcul3.chiffre4.Text = chiffre1d
                    Else
                        calcul3.chiffre3.Text = chiffre1d
                        calcul3.chiffre4.Text = chiffre3g
                    End If
                    calcul3.signe2.Text = ":"
                End If
            End If

            ' The third line, from the tile above, pairs chiffre4b with chiffre1h in the same four
            ' ways.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul3.chiffre5.Text = chiffre4b
                    calcul3.chiffre6.Text = chiffre1h
                    calcul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If

                    calcul3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul3.chiffre5.Text = chiffre4b
                        calcul3.chiffre6.Text = chiffre1h
                    Else
                        calcul3.chiffre5.Text = chiffre1h
                        calcul3.chiffre6.Text = chiffre4b
                    End If
                    calcul3.signe3.Text = ":"
                End If

            End If

            ' A side with no neighbour shows "/" in both operands and in its answer box. The
            ' answer box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calcul3.chiffre3.Text = "/"
                calcul3.chiffre4.Text = "/"
                calcul3.resultat2.Text = "/"
                calcul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul3.chiffre5.Text = "/"
                calcul3.chiffre6.Text = "/"
                calcul3.resultat3.Text = "/"
                calcul3.resultat3.Enabled = False
            End If
            ' When only the first line is filled, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label in use gets nombrechiffre and " x" in
            ' front. For example, nombrechiffre 3 gives "3 x". m3 to m6 are set only for lines
            ' that were filled.
            If chiffremultiple = 1 Then
                calcul3.m1.Text = nombrechiffre & " x"
                calcul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul3.m3.Text = nombrechiffre & " x"
                    calcul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul3.m5.Text = nombrechiffre & " x"
                    calcul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        '****************************************************************************************************
        If trg1 = 0 Then
            ' Second placement, tried only when the first did not anchor: the tile sits 30 pixels
            ' left of a fixed odd tile whose g side must have code 2 or 4. Its number becomes
            ' chiffre2g, and gauche is set to 1 when the tile snaps.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False Then
                            If triangle12_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is now centred on ctrl.Left - 30. Example: ctrl at
                                ' Left 200 and the tile at Left 165 gives 165 - 170 = -5, inside,
                                ' so the tile snaps to Left 170 on ctrl's row.
                                If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left - 30) <= 10 And triangle12_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_6.Top = ctrl.Top
                                        triangle12_6.Left = ctrl.Left - 30
                                        triangle12_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A wrong colour on the anchoring g side sends the tile
                                        ' home and ends the handler. The third placement is never
                                        ' tried after this.
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour to the left of the tile: a fixed tile exactly 30 pixels further left with
            ' d code 1 or 4. Its number, chiffre3d, is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour above: a fixed tile exactly 53 pixels up at the same Left with b code 3 or
            ' 4. Its number, chiffre4b, is paired with chiffre1h, as in the first placement.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check as before, so a left-side drop onto a spot held by
            ' a fixed even tile is refused.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                            If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                triangle12_6.Enabled = True
                                triangle12_6.Top = triangle12_1.Top
                                triangle12_6.Left = triangle12_1.Left
                                triangle12_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    Next
                Next
            Next

            ' Exercise window for the left placement. The first line pairs chiffre2g with
            ' chiffre1d, and the same operation rules decide the sign and order.
            If trg2 = 1 Then

                Dim calcul4 As New calculseul()
                calcul4.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                '****************************************************************************************************
                'C'est là que se fait le calcul proprement dit !
                If operation = 1 Then
                    calcul4.chiffre1.Text = chiffre2g
                    calcul4.chiffre2.Text = chiffre1d
                    calcul4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Here too the greater-comparing operand leads for subtraction. With chiffre2g
                    ' = 2 and chiffre1d = 9 the line reads 9 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If

                    calcul4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul4.chiffre1.Text = chiffre2g
                        calcul4.chiffre2.Text = chiffre1d
                    Else
                        calcul4.chiffre1.Text = chiffre1d
                        calcul4.chiffre2.Text = chiffre2g
                    End If
                    calcul4.signe1.Text = ":"
                End If
                ' The second line uses the left neighbour's chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre3.Text = chiffre3d
                        calcul4.chiffre4.Text = chiffre1g
                        calcul4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If

                        calcul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul4.chiffre3.Text = chiffre3d
                            calcul4.chiffre4.Text = chiffre1g
                        Else
                            calcul4.chiffre3.Text = chiffre1g
                            calcul4.chiffre4.Text = chiffre3d
                        End If
                        calcul4.signe2.Text = ":"
                    End If
                End If
                ' The third line uses chiffre4b from the tile above against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul4.chiffre5.Text = chiffre4b
                        calcul4.chiffre6.Text = chiffre1h
                        calcul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul4.chiffre5.Text = chiffre4b
                            calcul4.chiffre6.Text = chiffre1h
                        Else
                            calcul4.chiffre5.Text = chiffre1h
                            calcul4.chiffre6.Text = chiffre4b
                        End If
                        calcul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul4.chiffre5.Text = chiffre4b
                            calcul4.chiffre6.Text = chiffre1h
                        Else
                            calcul4.chiffre5.Text = chiffre1h
                            calcul4.chiffre6.Text = chiffre4b
                        End If

                        calcul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul4.chiffre5.Text = chiffre4b
                            calcul4.chiffre6.Text = chiffre1h
                        Else
                            calcul4.chiffre5.Text = chiffre1h
                            calcul4.chiffre6.Text = chiffre4b
                        End If
                        calcul4.signe3.Text = ":"
                    End If
                End If
                ' Missing sides are filled with "/" and their answer boxes disabled, exactly as
                ' for the first placement.
                If trd2 = 0 Then
                    calcul4.chiffre3.Text = "/"
                    calcul4.chiffre4.Text = "/"
                    calcul4.resultat2.Text = "/"
                    calcul4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul4.chiffre5.Text = "/"
                    calcul4.chiffre6.Text = "/"
                    calcul4.resultat3.Text = "/"
                    calcul4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul4.total.Text = "/"
                    calcul4.total.Enabled = False
                End If
                ' Labels in this window get the nombrechiffre prefix only for the lines that
                ' exist.
                If chiffremultiple = 1 Then
                    calcul4.m1.Text = nombrechiffre & " x"
                    calcul4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul4.m3.Text = nombrechiffre & " x"
                        calcul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul4.m5.Text = nombrechiffre & " x"
                        calcul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '****************************************************************************************************
        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when neither side placement anchored: the tile sits 53
            ' pixels below a fixed odd tile at the same Left, whose b side must have code 3 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False Then
                            If triangle12_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. Example: ctrl at Top
                                ' 100, Left 200 and the tile dropped at Top 150, Left 204 gives
                                ' 150 - 100 - 53 = -3 and 4, both inside, so the tile snaps to Top
                                ' 153, Left 200.
                                If triangle12_6.Top - ctrl.Top - 53 <= 10 And triangle12_6.Top - ctrl.Top - 53 >= -10 And triangle12_6.Left - ctrl.Left <= 10 And triangle12_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_6.Top = ctrl.Top + 53
                                        triangle12_6.Left = ctrl.Left
                                        triangle12_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbours of the lower placement are looked up on the tile's own row. First is one
            ' exactly 30 pixels to the left with d code 1 or 4, whose chiffre3d pairs with
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1

                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The other is one exactly 30 pixels to the right with g code 2 or 4. Its number is
            ' kept in chiffre4g rather than chiffre4b, and it pairs with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_6.Left + 30 = ctrl3.Left And triangle12_6.Top = ctrl3.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1

                                    Else
                                        triangle12_6.Top = triangle12_1.Top
                                        triangle12_6.Left = triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This occupancy check is the same as before and also applies when the lower placement
            ' did not anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                            If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                triangle12_6.Enabled = True
                                triangle12_6.Top = triangle12_1.Top
                                triangle12_6.Left = triangle12_1.Left
                                triangle12_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    Next
                Next
            Next

            '****************************************************************************************************
            If trg3 = 1 Then

                ' Exercise window for the lower placement. The first line pairs the upper tile's
                ' chiffre2b with chiffre1h.
                Dim calcul5 As New calculseul()
                calcul5.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                '****************************************************************************************************
                'C'est là que se fait le calcul proprement dit !
                If operation = 1 Then
                    calcul5.chiffre1.Text = chiffre2b
                    calcul5.chiffre2.Text = chiffre1h
                    calcul5.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul5.chiffre1.Text = chiffre2b
                        calcul5.chiffre2.Text = chiffre1h
                    Else
                        calcul5.chiffre1.Text = chiffre1h
                        calcul5.chiffre2.Text = chiffre2b
                    End If
                    calcul5.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        calcul5.chiffre1.Text = chiffre2b
                        calcul5.chiffre2.Text = chiffre1h
                    Else
                        calcul5.chiffre1.Text = chiffre1h
                        calcul5.chiffre2.Text = chiffre2b
                    End If

                    calcul5.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul5.chiffre1.Text = chiffre2b
                        calcul5.chiffre2.Text = chiffre1h
                    Else
                        calcul5.chiffre1.Text = chiffre1h
                        calcul5.chiffre2.Text = chiffre2b
                    End If
                    calcul5.signe1.Text = ":"
                End If
                ' The second line, from the left neighbour, pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre3.Text = chiffre3d
                        calcul5.chiffre4.Text = chiffre1g
                        calcul5.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If

                        calcul5.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul5.chiffre3.Text = chiffre3d
                            calcul5.chiffre4.Text = chiffre1g
                        Else
                            calcul5.chiffre3.Text = chiffre1g
                            calcul5.chiffre4.Text = chiffre3d
                        End If
                        calcul5.signe2.Text = ":"
                    End If
                End If
                ' The third line comes from the right-hand neighbour here, so it pairs chiffre4g
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul5.chiffre5.Text = chiffre4g
                        calcul5.chiffre6.Text = chiffre1d
                        calcul5.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul5.chiffre5.Text = chiffre4g
                            calcul5.chiffre6.Text = chiffre1d
                        Else
                            calcul5.chiffre5.Text = chiffre1d
                            calcul5.chiffre6.Text = chiffre4g
                        End If
                        calcul5.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            calcul5.chiffre5.Text = chiffre4g
                            calcul5.chiffre6.Text = chiffre1d
                        Else
                            calcul5.chiffre5.Text = chiffre1d
                            calcul5.chiffre6.Text = chiffre4g
                        End If

                        calcul5.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul5.chiffre5.Text = chiffre4g
                            calcul5.chiffre6.Text = chiffre1d
                        Else
                            calcul5.chiffre5.Text = chiffre1d
                            calcul5.chiffre6.Text = chiffre4g
                        End If
                        calcul5.signe3.Text = ":"
                    End If
                End If
                ' Unused lines and the total are blanked with "/" and disabled by the same rules
                ' as in the other two windows.
                If trd3 = 0 Then
                    calcul5.chiffre3.Text = "/"
                    calcul5.chiffre4.Text = "/"
                    calcul5.resultat2.Text = "/"
                    calcul5.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul5.chiffre5.Text = "/"
                    calcul5.chiffre6.Text = "/"
                    calcul5.resultat3.Text = "/"
                    calcul5.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul5.total.Text = "/"
                    calcul5.total.Enabled = False
                End If
                ' The nombrechiffre prefix is applied to m1 and m2 always, and to m3 to m6 only
                ' for filled lines.
                If chiffremultiple = 1 Then
                    calcul5.m1.Text = nombrechiffre & " x"
                    calcul5.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul5.m3.Text = nombrechiffre & " x"
                        calcul5.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul5.m5.Text = nombrechiffre & " x"
                        calcul5.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '****************************************************************************************************
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'On n'a mis aucun triangle : on laisse cela en place
            triangle12_6.Top = triangle12_1.Top
            triangle12_6.Left = triangle12_1.Left
        End If
        ' compteurtriangle is raised only when one of the placements anchored the tile. Refusals
        ' that left through Exit Sub never reach this point. The count is written straight into
        ' compteur's text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        '****************************************************************************************************
    End Sub

End Class
