' Handles the mouse button being released over the tile triangle25_2 in Panel1: it tries to snap
' the tile next to, or under, a tile already on the board, checks that each touching side has a
' colour code that fits, and then opens a calculseul window with one arithmetic pair per touching
' side. Placed tiles are recognised by Enabled = False and found by building names of the form
' triangleN_M for N from 1 to 61 and matching them against Panel1.Controls. Three anchor cases are
' tried in order: to the right of a tile, to the left of one, then under one. Each later case runs
' only when the earlier ones found no anchor. Results pass through shared fields: couleur1 or
' chiffre is set before couleur_triangle() or chiffrage() is called, and couleur, chiffred,
' chiffreg or chiffreb is read right after. Any rejected drop puts the tile back at the position
' of triangle25_1 and leaves the handler.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every exit path either leaves the tile snapped and disabled, or sends it to triangle25_1's
    ''' position. The handler raises compteurtriangle only when an anchor was accepted and no later
    ''' check rejected the drop.
    ''' </summary>
    Private Sub triangle25_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_2.MouseUpEvent
        'Event UP
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' Button 2 is the right mouse button. The tile is swapped for triangle25_3, and the rest of
        ' the handler does not run for triangle25_2.
        If e.button = 2 Then
            triangle25_2.Visible = False
            triangle25_3.Visible = True
            triangle25_3.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. Any other button except 2 falls through with
            ' _mouseDown unchanged and still runs the placement logic.
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they would keep the previous drop's
        ' values without this reset. trg1, trg2 and trg3 mark which anchor case matched. The d and
        ' h flags of the same number mark the two further neighbours found for that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own operands. In every case chiffre1g is paired with the neighbour 30 px to
        ' the left, chiffre1d with the neighbour 30 px to the right, and chiffre1h with the
        ' neighbour 53 px above.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 9
        ' Case 1 looks for a placed tile whose right edge triangle25_2 was dropped against. Only
        ' suffixes 1, 3 and 5 are scanned as anchors. Each candidate name triggers a full walk of
        ' Panel1.Controls, so one pass costs 61 x 3 walks of the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The height test only accepts a drop whose Top lies at least one tile
                        ' height above socle1. For example, with socle1.Top 500 and
                        ' triangle1_1.Height 53, Top must be below 447. A drop at or below that
                        ' line matches no anchor.
                        If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. couleur_triangle() runs
                            ' before the position test, so couleur is refreshed for every placed
                            ' tile the scan meets, near or not.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted when the tile lies within 10 px, inclusive, of
                            ' one tile width (30 px) to the right of ctrl, and at ctrl's Top.
                            ' Example: ctrl at Left 100, Top 200 and a drop at Left 135, Top 205
                            ' give offsets 5 and 5, so the tile snaps to Left 130, Top 200.
                            If ((triangle25_2.Top - ctrl.Top) <= 10 And (triangle25_2.Top - ctrl.Top) >= -10) And ((triangle25_2.Left - (ctrl.Left + 30)) <= 10 And (triangle25_2.Left - (ctrl.Left + 30)) >= -10) Then
                                ' For the neighbour's d side, only colour codes 1 and 4 are
                                ' accepted. Any other code rejects the whole drop at once.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre takes the same coul string as couleur1, so
                                    ' chiffrage() reads the number on the anchor's d side, which
                                    ' is taken from chiffred into chiffre2d.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' After snapping, the later neighbour tests can use exact
                                    ' equality on Left and Top. Disabling the tile marks it as
                                    ' placed, the same marker the scans use for other tiles.
                                    triangle25_2.Top = ctrl.Top
                                    triangle25_2.Left = ctrl.Left + 30
                                    triangle25_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch ends the handler before any calcul window
                                    ' opens or the counter moves.
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the tile snapped, this looks for a placed tile exactly 30 px to its right. That
        ' tile's g side must carry colour 3 or 4, and its number goes to chiffre3g for row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact comparison, not the 10 px window, because
                                ' triangle25_2 now sits exactly at the anchor's Top and one width
                                ' to its right.
                                If (triangle25_2.Left + 30) = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection here also re-enables triangle25_2, undoing the
                                        ' placement made by the anchor step, before sending it
                                        ' home.
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' The tile directly above is checked the same way: 53 px higher at the same Left, on its b
        ' side, with colour 2 or 4. Its number goes to chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 is used here as the vertical step between rows, just as 30 is
                                ' used as the horizontal step.
                                If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        triangle25_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' This is the occupancy check over suffixes 2, 4 and 6. If a placed tile sits at exactly
        ' triangle25_2's Top and Left, the spot is taken and the tile goes home. triangle25_2 has
        ' suffix 2 and is disabled once snapped, so its own name is excluded. The check runs even
        ' when case 1 found no anchor.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle25_2" Then
                                triangle25_2.Enabled = True
                                triangle25_2.Top = triangle25_1.Top
                                triangle25_2.Left = triangle25_1.Left
                                triangle25_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' A new calculseul window opens for each accepted case-1 drop. Row 1 pairs the anchor's
        ' chiffre2d with chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3 pairs
        ' chiffre4b with chiffre1h.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation chooses the sign and the order of the operands. For + the neighbour's
            ' number comes first. For - and : the larger value comes first, so 5 and 9 show as 9 -
            ' 5. For x the order is random. A value outside 1 to 4 leaves the row's operands and
            ' sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the values are equal, the Else branch puts chiffre1g first, and the display
                ' is the same either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(Rnd() * 2 + 1) gives 1 or 2 because Rnd
                ' returns a value in [0, 1). For example, Rnd 0.7 gives Int(2.4) = 2, so the
                ' tile's own chiffre1g is shown first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If (mul = 1) Then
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
            ' Row 2 is filled only when the right-hand neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The same larger-first test, applied to the right neighbour's chiffre3g and
                    ' this tile's chiffre1d.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This draw is independent of row 1, so the two rows can show their operands
                    ' in different orders.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If (mul = 1) Then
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
            ' Row 3 is filled only when the upper neighbour was found.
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
                    mul = Int(Rnd() * 2 + 1)
                    If (mul = 1) Then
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
            ' A row with no neighbour shows / in both operands and in its result box, and the box
            ' is disabled so nothing can be typed in it.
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
            ' When only row 1 is present, the total box is marked / and disabled too. One more
            ' neighbour is enough to keep it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in a filled row gets nombrechiffre
            ' followed by " x". Rows marked / get no prefix.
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

        ' Case 2 is tried only if case 1 found no anchor. The drop must be within 10 px of 30 px
        ' left of a placed tile, and that tile's g side must carry colour 3 or 4. gauche is set to
        ' 1 only on this path.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and a drop at Left 62, Top
                                ' 197 give 62 - 70 = -8 and -3. Both are inside the window, so the
                                ' tile snaps to Left 70, Top 200.
                                If ((triangle25_2.Top - ctrl.Top) <= 10 And (triangle25_2.Top - ctrl.Top) >= -10) And ((triangle25_2.Left - (ctrl.Left - 30)) <= 10 And (triangle25_2.Left - (ctrl.Left - 30)) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle25_2.Top = ctrl.Top
                                        triangle25_2.Left = ctrl.Left - 30
                                        triangle25_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The free side is now the left. A placed tile exactly 30 px to the left is checked on
            ' its d side with colour 1 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality is used, because triangle25_2 was just
                                    ' aligned one width to the left of its anchor.
                                    If (triangle25_2.Left - 30) = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The tile above is checked just as in case 1, and its number again goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle25_2.Top - 53 = ctrl3.Top And triangle25_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The occupancy check runs again, against the position case 2 may just have set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Rows in calcul2: the anchor's chiffre2g with chiffre1d, the left neighbour's
            ' chiffre3d with chiffre1g, and the upper neighbour's chiffre4b with chiffre1h. The
            ' sign and order rules match case 1.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: with chiffre2g 2 and chiffre1d 4, row 1 shows 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If (mul = 1) Then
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
                ' Row 2 in this case comes from the left neighbour, not the right one as in case
                ' 1.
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
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If (mul = 1) Then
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
                        mul = Int(Rnd() * 2 + 1)
                        If (mul = 1) Then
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
                ' The / markings follow the case-1 rules, keyed on trd2 and trh2.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix follows the same rule as in case 1, keyed on this case's flags.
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

        ' Case 3 is tried only when neither side anchor was found. The drop must be about 53 px
        ' below a placed tile, within 10 px on both axes, and that tile's b side must carry colour
        ' 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle25_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 100, Left 200 and a drop at Top 160, Left
                                ' 195 give 160 - 100 - 53 = 7 and -5, so the tile snaps to Top
                                ' 153, Left 200.
                                If ((triangle25_2.Top - ctrl.Top - 53) <= 10 And (triangle25_2.Top - ctrl.Top - 53) >= -10) And ((triangle25_2.Left - ctrl.Left) <= 10 And (triangle25_2.Left - ctrl.Left) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle25_2.Top = ctrl.Top + 53
                                        triangle25_2.Left = ctrl.Left
                                        triangle25_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_2.Top = triangle25_1.Top
                                        triangle25_2.Left = triangle25_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The left neighbour, exactly 30 px away, is checked on its d side with colour 1 or 4,
            ' and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle25_2.Left - 30) = ctrl2.Left And triangle25_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The right neighbour is checked on its g side with colour 3 or 4, and its number goes
            ' to chiffre4g. In this case trh3 records the right-hand side, because the upper side
            ' is already the anchor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle25_2.Left + 30) = ctrl3.Left And triangle25_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_2.Top = triangle25_1.Top
                                            triangle25_2.Left = triangle25_1.Left
                                            triangle25_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The occupancy check runs a further time, now after the case-3 snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_2.Top = ctrl4.Top And triangle25_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle25_2" Then
                                    triangle25_2.Enabled = True
                                    triangle25_2.Top = triangle25_1.Top
                                    triangle25_2.Left = triangle25_1.Left
                                    triangle25_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Rows in calcul3: the upper anchor's chiffre2b with chiffre1h, the left neighbour's
            ' chiffre3d with chiffre1g, and the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Int(Rnd() * 2 + 1): Rnd 0.3 gives Int(1.6) = 1, so the anchor's chiffre2b is
                    ' shown first.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If (mul = 1) Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If (mul = 1) Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the right neighbour here, paired with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If (mul = 1) Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The / markings follow the case-1 rules, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The prefix follows the same rule as in case 1, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No case found an anchor, so the tile returns to triangle25_1's position and the counter
        ' is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_2.Top = triangle25_1.Top
            triangle25_2.Left = triangle25_1.Left
        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later case runs only when the
        ' earlier flags are 0. So each accepted drop adds exactly one to compteurtriangle, which
        ' is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
