' Handles the release of the draggable tile triangle39_4 on Panel1: a right release swaps it for
' triangle39_5, and any other release tries to lock it beside a tile that is already placed.
' Placed tiles are recognised as disabled controls named triangle<n>_<m>. The drop is matched
' against a neighbour to its left, then to its right, then above it, and the first side that
' matches in range fixes the position and disables the tile. Each edge that touches a placed
' neighbour is checked for colour by setting couleur1, calling couleur_triangle and reading
' couleur, and its number is read by setting chiffre, calling chiffrage and reading chiffred,
' chiffreg or chiffreb. A wrong colour or an overlap sends the tile back to the position of
' triangle39_1, while an accepted placement opens a calculseul window with one arithmetic row per
' touching edge and raises the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement cases exclude each other: the second runs only when trg1 is still 0, and
    ''' the third only when both trg1 and trg2 are 0. Every rejection leaves through Exit Sub before
    ''' the counter update at the end, so a rejected drop is never counted.
    ''' </summary>
    Private Sub triangle39_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_4.MouseUpEvent

        'bouton droit de la souris
        If e.button = 2 Then
            ' A right click swaps this tile for triangle39_5 and raises it above the other
            ' controls. The placement logic below does not run after a right release.
            triangle39_4.Visible = False
            triangle39_5.Visible = True
            triangle39_5.BringToFront()
            Exit Sub
        End If
        'bouton gauche de la souris
        If e.button = 1 Then
            ' Only a left release clears the drag flag. A button value other than 1 or 2 skips
            ' this line but still goes through all the placement logic below.
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between releases
        ' and must be cleared here. In each case trg marks the first neighbour found, and trd and
        ' trh mark the second and third touching edges.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' This tile's own edge numbers. Each one is the second operand paired with the number of
        ' the neighbour edge that touches the matching side: g with a neighbour's d edge, d with a
        ' neighbour's g edge, and h with a neighbour's b edge.
        chiffre1g = 9 : chiffre1d = 6 : chiffre1h = 3
        'le triangle est à la droite
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name is compared against every control of Panel1, so controls
                ' outside Panel1 are never found.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled means already placed. The height test accepts only drops whose
                        ' top is more than one tile height (triangle1_1.Height) above socle1. A
                        ' lower drop finds no neighbour in any case and falls through to the reset
                        ' near the end.
                        If ctrl.Enabled = False And triangle39_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) removes the eight letters of "triangle": for
                            ' triangle12_3 it gives 12_3, so couleur1 becomes coul12_3d, the right
                            ' edge of that neighbour. The colour is looked up for every placed
                            ' candidate, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 px either way of the slot 30 px right of
                            ' the neighbour, at the same Top. Example: neighbour at Left 100, Top
                            ' 200 and drop at Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 =
                            ' −5, both in range, so the tile snaps to Left 130, Top 200.
                            If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 And triangle39_4.Left - (ctrl.Left + 30) <= 10 And triangle39_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour 3 or 4 fits on this edge. Any other colour on a near
                                ' neighbour rejects the whole drop at once, whatever later
                                ' candidates would give.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set just before this call and chiffred is read
                                    ' just after it, so the number is copied into chiffre2d before
                                    ' any later chiffrage call runs.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle39_4.Top = ctrl.Top
                                    triangle39_4.Left = ctrl.Left + 30
                                    ' Disabling is the same "placed" mark that the searches test
                                    ' on other tiles. The exact snap lets the later searches use
                                    ' strict equality on Top and Left. The loop keeps scanning
                                    ' afterwards, so another neighbour in range would snap the
                                    ' tile again.
                                    triangle39_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the tile goes back to triangle39_1's position,
                                    ' with no counter change and no calculation window.
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next
        '1er triangle : la liste de droite
        If trg1 = 1 Then
            ' Second edge of the first case, run only after a snap. A placed tile exactly 30 px to
            ' the right at the same Top touches this tile's right side, so its left edge (suffix
            ' g) is checked. Exact equality works only because the snap above aligned this tile.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                'le nom du premier triangle
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' No tolerance here: a neighbour placed even 1 px off is not seen
                                ' as touching.
                                If triangle39_4.Left + 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                    ' Colours 1 and 4 fit a left edge. chiffre3g keeps the
                                    ' neighbour's number for the second calculation row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A bad second edge undoes the snap. The tile goes back
                                        ' and is enabled again so it can be dragged, even though
                                        ' trg1 is already 1, and leaving here skips both the
                                        ' window and the counter.
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If
        'le triangle est en haut
        If trg1 = 1 Then
            ' Third edge: a placed tile whose Top is exactly 53 px less, at the same Left, sits
            ' above this one. Its bottom edge (suffix b) must have colour 2 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared by the first two cases and is
                                        ' overwritten each time an upper edge matches.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        triangle39_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If
        ' Overlap guard, run whether or not a neighbour was found. If a placed tile with an even
        ' second index (2, 4 or 6) has exactly this tile's Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Its own name is excluded because triangle39_4 falls inside this
                            ' range and, once snapped and disabled, would always match itself.
                            If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                triangle39_4.Enabled = True
                                triangle39_4.Top = triangle39_1.Top
                                triangle39_4.Left = triangle39_1.Left
                                triangle39_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next
        ' Calculation window for the first case. Row 1 pairs the left neighbour's number with
        ' chiffre1g, row 2 pairs the right neighbour's number with chiffre1d, and row 3 pairs the
        ' upper neighbour's number with chiffre1h. The operation field picks the sign.
        If trg1 = 1 Then
            'nombre posé à gauche avec même puissance
            Dim calculseul1 As New calculseul

            ' Show does not block, so the labels are filled right after the window appears and
            ' this handler goes on to the counter update. If operation is not 1 to 4, no row gets
            ' numbers or a sign.
            calculseul1.Show()
            ' Addition keeps the neighbour's number first.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts first the value that compares greater. With chiffre2d = 4 and
                ' chiffre1g = 9 the test is false and the row reads 9 - 4. On a tie, the tile's
                ' own number comes first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with about equal chance. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts
                ' the tile's own number first. Randomize reseeds from the timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, shown with a colon.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            'nombre posé à droite avec puissance en moins
            If trd1 = 1 Then
                ' Row 2 is filled only when the right side also touched a neighbour. It repeats
                ' the four-operation pattern with chiffre3g and chiffre1d.
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            'nombre posé en haut avec puissance encore en moins
            If trh1 = 1 Then
                ' Row 3, for a neighbour above, pairs chiffre4b with chiffre1h using the same
                ' rules.
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' An edge with no neighbour shows "/" in both operands and in its result, and the
            ' result box is disabled so it takes no input.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When only the first row is filled, the total box is also blanked and disabled. With
            ' at least one more row, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row get the prefix
            ' nombrechiffre followed by " x". Rows left as "/" get no prefix.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second case, tried only when no left neighbour was accepted. The drop is matched to a
        ' placed tile on its right, so this tile lands 30 px to that tile's left, and the
        ' neighbour's left edge (g, colour 1 or 4) meets this tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-tile and height conditions as in the first case.
                            If ctrl.Enabled = False And triangle39_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window, now centred on ctrl.Left − 30. A neighbour
                                ' at Left 100 accepts drops with Left from 60 to 80 and Top within
                                ' 10 of its own.
                                If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 And triangle39_4.Left - (ctrl.Left - 30) <= 10 And triangle39_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number is kept for row 1 of
                                        ' this case.
                                        chiffre2g = chiffreg
                                        triangle39_4.Top = ctrl.Top
                                        triangle39_4.Left = ctrl.Left - 30
                                        triangle39_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            If trg2 = 1 Then
                ' Here the second edge is on the left: a placed tile exactly 30 px to the left, at
                ' the same Top, whose right edge (d) must have colour 3 or 4.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_4.Left - 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            If trg2 = 1 Then
                ' The check for a tile above is the same as in the first case. It fills chiffre4b
                ' and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            ' Same overlap guard for the second case. It runs even when no right neighbour was
            ' found, in which case only an exact overlap can undo anything.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    triangle39_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            ' Window for the second case. Row 1 pairs the right neighbour's chiffre2g with
            ' chiffre1d, row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                'nombre posé à gauche avec même puissance
                Dim calculseul2 As New calculseul

                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Multiplication order is drawn at random, as in the first window.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                'nombre posé à droite avec puissance en moins
                If trd2 = 1 Then
                    ' Row 2 uses the left neighbour here, because the first neighbour of this case
                    ' sat on the right.
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                'nombre posé en haut avec puissance encore en moins
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked by the same rules as in the first window.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        If trg1 = 0 And trg2 = 0 Then 'pas de triangle à gauche ---> le triangle est en haut
            ' Third case, reached only when neither side neighbour was accepted. The drop must lie
            ' about 53 px below a placed tile, so that tile's bottom edge (b, colour 2 or 4) meets
            ' this one.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-tile and height conditions as in the other two cases.
                            If ctrl.Enabled = False And triangle39_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: neighbour at Top 100, Left 50 and drop at Top 160, Left
                                ' 45 give 160 − 100 − 53 = 7 and 45 − 50 = −5, both within 10, so
                                ' the tile snaps to Top 153, Left 50.
                                If triangle39_4.Top - ctrl.Top - 53 <= 10 And triangle39_4.Top - ctrl.Top - 53 >= -10 And triangle39_4.Left - ctrl.Left <= 10 And triangle39_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snap below the neighbour and mark the tile as placed.
                                        ' The exact side tests that follow rely on this Top.
                                        triangle39_4.Top = ctrl.Top + 53
                                        triangle39_4.Left = ctrl.Left
                                        triangle39_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top
                                        triangle39_4.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            If trg3 = 1 Then
                ' Left side of a tile placed below: a placed tile 30 px to the left, at the same
                ' Top, with its right edge in colour 3 or 4, fills chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_4.Left - 30 = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            If trg3 = 1 Then
                ' Right side: a placed tile 30 px to the right with its left edge in colour 1 or 4
                ' fills chiffre4g and trh3. In this case the trh flag stands for the right edge,
                ' not the top.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_4.Left + 30 = ctrl3.Left And triangle39_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top
                                            triangle39_4.Left = triangle39_1.Left
                                            triangle39_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If
            ' Overlap guard for the third case. It is the last chance to undo the drop before the
            ' window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True
                                    triangle39_4.Top = triangle39_1.Top
                                    triangle39_4.Left = triangle39_1.Left
                                    triangle39_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next
            ' Window for the third case. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                'nombre posé à gauche avec même puissance
                Dim calculseul3 As New calculseul

                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                'nombre posé à droite avec puissance en moins
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                'nombre posé en haut avec puissance encore en moins
                If trh3 = 1 Then
                    ' Row 3 here holds the right neighbour, because the top edge was already used
                    ' by row 1.
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'on pose : "gauche x droite" ou "droite x gauche"
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked as in the other windows.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No neighbour was accepted in any case, so the tile goes back to triangle39_1's position.
        ' It stays enabled because no branch disabled it during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_4.Top = triangle39_1.Top
            triangle39_4.Left = triangle39_1.Left
        End If

        ' Counts one accepted tile per release. This is reached only when none of the checks above
        ' left early, and the count carries over between releases because compteurtriangle is not
        ' a local variable.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
