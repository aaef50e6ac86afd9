' Handles the release of the draggable tile triangle30_6 over the board in Panel1. A right click
' swaps it for triangle30_1, while any other button tries to snap it beside a tile already placed.
' Placement is tried in a fixed order: to the right of an anchor, then to its left, then below it.
' Each attempt sets couleur1 or chiffre, calls couleur_triangle or chiffrage, and reads couleur,
' chiffreg, chiffred or chiffreb afterwards, and placed tiles are recognised by Enabled = False. A
' successful drop opens a calculseul form with one to three operations pairing neighbour values
' with this tile's own and bumps the placed-tile counter, while a rejected drop returns the tile
' to triangle30_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection path puts the tile back at triangle30_1's Top and Left and leaves through
    ''' Exit Sub, so no form opens and the counter stays unchanged; only a drop that passes every
    ''' check reaches the form-building and counting code.
    ''' </summary>
    Private Sub triangle30_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_6.MouseUpEvent
        ' One form variable per anchor direction: calcul3 is filled when the tile lands right of
        ' an anchor, calcul2 when it lands left of one, calcul1 when it lands below one; at most
        ' one of them is created per release.
        Dim calcul3 As calculseul
        Dim calcul2 As calculseul
        Dim calcul1 As calculseul
        ' In this ActiveX mouse event, 1 is the left button and 2 the right. A right click swaps
        ' this tile for triangle30_1 and returns, so the placement checks below do not run.
        If e.button = 2 Then
            triangle30_6.Visible = False
            triangle30_1.Visible = True
            triangle30_1.BringToFront()
            Exit Sub
        End If
        ' Any button value other than 2 goes on to the placement checks below; only button 1 also
        ' clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are form-level and are read across the whole handler, so they are zeroed on
        ' every release; trg1, trg2 and trg3 record which anchor direction succeeded, and the
        ' matching trd and trh flags record whether a second and third neighbour also matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own values for its g, d and h sides. In the forms, chiffre1g is always
        ' paired with a neighbour's d value, chiffre1d with a neighbour's g value, and chiffre1h
        ' with a neighbour's b value.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 1
        ' Candidate names run from triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5),
        ' and each name is matched against every control in Panel1, so a name with no control is
        ' simply skipped; only odd-suffixed tiles can serve as anchors or neighbours.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the mark of a tile already on the board. The height
                        ' test requires the dropped tile to sit at least one tile height above
                        ' socle1; lower drops never anchor here and fall through to the return at
                        ' the end.
                        If (ctrl.Enabled = False) And (triangle30_6.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid(triangle, 9, 12) drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d"; couleur
                            ' is tested right after couleur_triangle runs.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 px on both axes around the spot 30
                            ' px right of the anchor. Example: anchor at Left 200, Top 100, tile
                            ' dropped at Left 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5,
                            ' both inside, so it snaps to Left 230, Top 100.
                            If ((triangle30_6.Top - ctrl.Top <= 10) And (triangle30_6.Top - ctrl.Top >= -10)) And ((triangle30_6.Left - (ctrl.Left + 30) <= 10) And (triangle30_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Only colours 2 or 4 accept the anchor's d side; any other colour
                                ' inside the window rejects the whole drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffre must be set before chiffrage is called; chiffred is
                                    ' read afterwards and kept as chiffre2d for row 1 of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle30_6.Top = ctrl.Top
                                    triangle30_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same mark every
                                    ' scan in this handler uses to find board tiles.
                                    triangle30_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After snapping, positions are compared exactly instead of through a window. This pass
        ' looks for a placed tile 30 px further right on the same row, whose g side (colour 1 or
        ' 4) faces this tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                If (((triangle30_6.Left + 30) = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already disabled by the snap, so a
                                        ' rejection here must also re-enable it; otherwise it
                                        ' would stay marked as placed at triangle30_1's spot.
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Looks for a placed tile exactly 53 px higher at the same Left, whose b side (colour 3 or
        ' 4) supplies the value paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                If (((triangle30_6.Top - 53) = ctrl3.Top) And (triangle30_6.Left = ctrl3.Left)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        triangle30_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy test over even-suffixed tiles (2, 4, 6). A placed one at exactly this position
        ' means the cell is taken, and the tile is re-enabled and sent back. The name test
        ' excludes the tile itself, since the snap may already have disabled it. This test runs
        ' after the colour checks, so a drop can pass those and still be refused here.
        For h = 1 To 61
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If ((triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6")) Then
                                triangle30_6.Enabled = True
                                triangle30_6.Top = triangle30_1.Top
                                triangle30_6.Left = triangle30_1.Left
                                triangle30_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Right-of placement succeeded. Row 1 is always filled; rows 2 and 3 are filled only when
        ' trd1 or trh1 found the extra neighbour.
        If trg1 = 1 Then

            ' A new form is created and shown on every successful drop, and its fields are written
            ' after Show.
            calcul3 = New calculseul
            calcul3.Show()


            ' operation selects the sign; addition writes the neighbour's value first.
            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2d
                calcul3.chiffre2.Text = chiffre1g
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1,
                ' 3) and Int yields 1 or 2, choosing the operand order for multiplication at
                ' random.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul3.chiffre1.Text = chiffre2d
                    calcul3.chiffre2.Text = chiffre1g
                Else
                    calcul3.chiffre1.Text = chiffre1g
                    calcul3.chiffre2.Text = chiffre2d
                End If
                calcul3.signe1.Text = ":"

            End If
            ' Row 2 pairs chiffre3g from the right-hand neighbour with chiffre1d, using the same
            ' four operation rules.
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

                Else
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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


            End If


            ' Row 3 pairs chiffre4b from the tile above with chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Rows with no matched neighbour show "/" and their answer box is disabled, so answers
            ' are only asked for real pairings.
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
            ' With only row 1 present, the total box is also marked "/" and disabled.
            If ((trd1 = 0) And (trh1 = 0)) Then
                calcul3.total.Text = "/"
                calcul3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each present row's m labels read nombrechiffre followed
            ' by " x" (for example "3 x" when nombrechiffre is 3); m1 and m2 are always set
            ' because row 1 always exists here.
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


        ' Left-of placement is tried only when no right-of anchor matched. The window is centred
        ' 30 px left of the anchor, and the anchor's g side (colour 1 or 4) faces this tile's d
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle30_6.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                If ((triangle30_6.Top - ctrl.Top <= 10) And (triangle30_6.Top - ctrl.Top >= -10)) And ((triangle30_6.Left - (ctrl.Left - 30) <= 10) And (triangle30_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        ' chiffre2g, the anchor's g value, is paired with
                                        ' chiffre1d in row 1 of calcul2.
                                        chiffre2g = chiffreg
                                        triangle30_6.Top = ctrl.Top
                                        triangle30_6.Left = ctrl.Left - 30
                                        triangle30_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour exactly 30 px further left on the same row; its d side (colour 2 or 4) is
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (((triangle30_6.Left - 30) = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top)) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile above is checked the same way as in the right-of branch and writes into the
            ' same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If (((triangle30_6.Top - 53) = ctrl3.Top) And (triangle30_6.Left = ctrl3.Left)) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy test as before, now against the left-snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6")) Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2 rows: chiffre2g with chiffre1d, chiffre3d with chiffre1g, chiffre4b with
            ' chiffre1h, under the same operation, "/" and multiplier rules as calcul3.
            If trg2 = 1 Then

                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                Else


                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d


                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = ":"
                    End If

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)


                            If mul = 1 Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g


                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "x"

                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = ":"


                        End If
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"


                    End If

                End If
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If ((trd2 = 0) And (trh2 = 0)) Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If

        ' Below placement runs only when neither side placement matched. The window is centred 53
        ' px under the anchor. Example: anchor at Top 100, Left 200, drop at Top 150, Left 205
        ' gives 150 - 100 - 53 = -3 and 205 - 200 = 5, so the tile snaps to Top 153, Left 200.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle30_6.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()

                                If ((triangle30_6.Top - ctrl.Top - 53 <= 10) And (triangle30_6.Top - ctrl.Top - 53 >= -10)) And ((triangle30_6.Left - (ctrl.Left) <= 10) And (triangle30_6.Left - (ctrl.Left) >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        ' The anchor's b value (colour 3 or 4) becomes chiffre2b
                                        ' and is paired with this tile's chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle30_6.Top = ctrl.Top + 53
                                        triangle30_6.Left = ctrl.Left
                                        triangle30_6.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle30_6.Top = triangle30_1.Top
                                        triangle30_6.Left = triangle30_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once below an anchor, the side neighbours are checked instead of one above: 30 px
            ' left for a d side (colour 2 or 4) paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If (((triangle30_6.Left - 30) = ctrl2.Left) And (triangle30_6.Top = ctrl2.Top)) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour 30 px right on the same row; its g side (colour 1 or 4) gives chiffre4g,
            ' paired with chiffre1d. trh3 flags it even though it is a side neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If (((triangle30_6.Left + 30) = ctrl3.Left) And (triangle30_6.Top = ctrl3.Top)) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_6.Top = triangle30_1.Top
                                            triangle30_6.Left = triangle30_1.Left
                                            triangle30_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy test, run on the below-snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle30_6.Top = ctrl4.Top) And (triangle30_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle30_6")) Then
                                    triangle30_6.Enabled = True
                                    triangle30_6.Top = triangle30_1.Top
                                    triangle30_6.Left = triangle30_1.Left
                                    triangle30_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul1 rows: chiffre2b with chiffre1h, chiffre3d with chiffre1g, chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then

                calcul1 = New calculseul
                calcul1.Show()

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2b
                    calcul1.chiffre2.Text = chiffre1h
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul1.chiffre1.Text = chiffre2b
                        calcul1.chiffre2.Text = chiffre1h
                    Else
                        calcul1.chiffre1.Text = chiffre1h
                        calcul1.chiffre2.Text = chiffre2b
                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2b
                            calcul1.chiffre2.Text = chiffre1h
                        Else
                            calcul1.chiffre1.Text = chiffre1h
                            calcul1.chiffre2.Text = chiffre2b
                        End If
                        calcul1.signe1.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul1.chiffre1.Text = chiffre2b
                            calcul1.chiffre2.Text = chiffre1h


                        Else
                            calcul1.chiffre1.Text = chiffre1h
                            calcul1.chiffre2.Text = chiffre2b
                        End If
                        calcul1.signe1.Text = ":"
                    End If
                End If

                ' Subtraction and division order, the random multiplication order and the "/"
                ' handling follow the same rules as the other two forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g


                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d

                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calcul1.chiffre3.Text = chiffre3d
                                calcul1.chiffre4.Text = chiffre1g
                            Else
                                calcul1.chiffre3.Text = chiffre1g
                                calcul1.chiffre4.Text = chiffre3d
                            End If
                            calcul1.signe2.Text = "x"

                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul1.chiffre3.Text = chiffre3d
                                calcul1.chiffre4.Text = chiffre1g
                            Else
                                calcul1.chiffre3.Text = chiffre1g
                                calcul1.chiffre4.Text = chiffre3d
                            End If
                            calcul1.signe2.Text = ":"

                        End If
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul1.chiffre5.Text = chiffre4g
                        calcul1.chiffre6.Text = chiffre1d
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = chiffre4g
                            calcul1.chiffre6.Text = chiffre1d
                        Else
                            calcul1.chiffre5.Text = chiffre1d
                            calcul1.chiffre6.Text = chiffre4g
                        End If
                        calcul1.signe3.Text = ":"

                    End If
                End If

                If trd3 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If ((trd3 = 0) And (trh3 = 0)) Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If
        ' No anchor matched in any direction: the tile goes back to triangle30_1's position and
        ' stays enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_6.Top = triangle30_1.Top
            triangle30_6.Left = triangle30_1.Left

        End If
        ' At most one of the three flags can be 1, so compteurtriangle rises by exactly one per
        ' accepted drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
