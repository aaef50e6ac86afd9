' Handles the release of the draggable tile triangle39_6 on Panel1. A left-button release tries to
' attach the tile beside or under a tile already on the board, and a right-button release swaps it
' for triangle39_1. Placement is tried in up to three orientations in turn: right of a placed
' odd-suffix tile, then left of one, then below one. Each orientation snaps the tile when it lands
' within 10 pixels and the touching edge passes the colour test, then checks the other edges
' against neighbours at exact offsets. Colour and number lookups go through shared fields:
' couleur1 or chiffre is set to a key such as "coul12_3d", couleur_triangle or chiffrage is
' called, and couleur or chiffred/chiffreg/chiffreb is read right after. A rejected drop sends the
' tile back to triangle39_1's position, while an accepted one opens a calculseul form with one
' operation per matched edge pair and increments compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every scan below treats a disabled control as a tile already on the board, so setting
    ''' Enabled = False is what marks triangle39_6 as placed, and enabled tiles are never used as
    ''' neighbours.
    ''' </summary>
    Private Sub triangle39_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_6.MouseUpEvent
        ' Button 2 is the right button: it hides this tile and shows triangle39_1 in its place.
        ' The handler leaves here, so the placement checks below do not run.
        If e.button = 2 Then
            triangle39_6.Visible = False
            triangle39_1.Visible = True
            ' BringToFront raises triangle39_1 above any overlapping controls in the z-order, so
            ' it is the one drawn and clicked at that spot.
            triangle39_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any other button number except 2
        ' still runs all the placement logic below and leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are cleared on every release. trg1, trg2 and trg3 record which orientation
        ' snapped, and the trd and trh flags record whether the other edges found matching
        ' neighbours. Together they decide which sections run and which rows of the form are
        ' filled or blanked.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are triangle39_6's own edge numbers, paired in the form with the neighbour's
        ' number on the touching edge. chiffre1g is always paired with a neighbour's d value,
        ' chiffre1d with a g value, and chiffre1h with a b value.
        chiffre1g = 6 : chiffre1d = 3 : chiffre1h = 9
        ' Builds the 183 names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5, and looks
        ' each one up by scanning all of Panel1.Controls. A name that matches no control is simply
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles are candidates, and only while
                        ' triangle39_6's Top is smaller than socle1.Top minus triangle1_1.Height.
                        ' For example, with socle1.Top 500 and a height of 60, a drop at Top 440
                        ' or lower on screen (Top at least 440) is never snapped in this pass.
                        If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character prefix "triangle", so
                            ' triangle12_3 gives "coul12_3d". The colour lookup runs for every
                            ' placed odd tile before the distance test, but couleur is only acted
                            ' on when the tile is in range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is the snap window: the tile must be within 10 pixels
                            ' inclusive, both vertically and horizontally, of the slot 30 pixels
                            ' right of the placed tile. For example, with ctrl at Left 200 and Top
                            ' 100, a drop at Left 238 and Top 95 gives offsets 8 and -5, so it
                            ' snaps to Left 230, Top 100.
                            If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And triangle39_6.Left - (ctrl.Left + 30) <= 10 And triangle39_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The touching d edge is accepted only for couleur 1 or 4. Across
                                ' all three orientations, d edges take 1 or 4, g edges take 2 or 4
                                ' and b edges take 3 or 4, so couleur 4 passes on any edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is keyed with the same string as the colour
                                    ' lookup, so the number read belongs to the same edge of the
                                    ' same tile.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The neighbour's d number is kept in chiffre2d and becomes
                                    ' one operand of the first row of the form.
                                    chiffre2d = chiffred
                                    triangle39_6.Top = ctrl.Top
                                    triangle39_6.Left = ctrl.Left + 30
                                    ' Disabling here is what later scans and the occupancy check
                                    ' use to recognise a placed tile. Every rejection after this
                                    ' point sets Enabled back to True.
                                    triangle39_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle39_1's
                                    ' position and the handler leaves, so no form opens and
                                    ' compteurtriangle is unchanged. Unlike the later rejections,
                                    ' this path leaves Enabled as it is.
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This section runs only after a snap, so positions are now exact and the neighbour tests
        ' use equality instead of a window. A right neighbour must sit exactly 30 pixels further
        ' right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour is read by its g edge, which touches this
                                ' tile's d side, so its number is paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match: with triangle39_6 snapped to Left 230, a
                                ' neighbour at Left 260 and the same Top counts, but one at Left
                                ' 259 does not.
                                If triangle39_6.Left + 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after a snap must also re-enable
                                        ' triangle39_6, because the snap disabled it. Without
                                        ' this, the tile would stay marked as placed at a slot it
                                        ' no longer holds.
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' A placed tile whose Top is exactly 53 pixels smaller and whose Left is equal sits
        ' directly above. It is read by its b edge, accepted for couleur 3 or 4, and its number
        ' goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the occupancy check over placed tiles with even suffixes 2, 4 and 6. If one sits
        ' at exactly the same Top and Left, the slot is taken and the drop is undone. It runs even
        ' when no snap happened, in which case the tile keeps its drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle39_6 itself. It belongs to this
                            ' even-suffix set and, once disabled by the snap, would otherwise
                            ' always match its own position.
                            If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                triangle39_6.Enabled = True
                                triangle39_6.Top = triangle39_1.Top
                                triangle39_6.Left = triangle39_1.Left
                                triangle39_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only when this orientation snapped. trd1 and trh1 then decide whether
        ' its second and third rows are filled or blanked with "/".
        If trg1 = 1 Then
            ' Each accepted drop creates and shows a new calculseul form, and its labels are
            ' filled in after Show.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation selects the sign. 1 adds in fixed order, 2 subtracts and 4 divides with
            ' the larger number first, and 3 multiplies in random order. For example, with
            ' operation 2, a neighbour 4 and own 6, the test 4 > 6 fails and the row reads 6 - 4;
            ' equal numbers also take the Else branch.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is always 1 or 2
                ' because Rnd returns values from 0 up to but not including 1; Rnd 0.7 gives
                ' Int(2.4) = 2, which puts this tile's own number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair by the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g number chiffre3g with chiffre1d, using
            ' the same sign and ordering rules as the first row.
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
                    ' The second and third rows each draw their own random order, so under
                    ' multiplication the rows of one form can be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the upper neighbour's b number chiffre4b with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row whose neighbour was not found shows "/" in both number labels and in its
            ' result box, and the result box is disabled.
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
            ' The total box is blanked and disabled only when both extra rows are missing. If
            ' either the second or third row exists, the total stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two number labels get the prefix
            ' nombrechiffre followed by " x". The prefix labels of blanked rows are not written.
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

        ' The second orientation is tried only when the first found no snap. Here triangle39_6 is
        ' attached to the left of a placed odd tile.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' This uses the same placement guard as the first orientation: only
                            ' placed tiles, and only while the tile is above socle1 by at least
                            ' one tile height.
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix is used because the placed tile's g edge touches
                                ' this tile's d side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the placed tile. With
                                ' ctrl at Left 200, drops from Left 160 to 180 and within 10
                                ' pixels of ctrl.Top snap to Left 170.
                                If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And triangle39_6.Left - (ctrl.Left - 30) <= 10 And triangle39_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_6.Top = ctrl.Top
                                        triangle39_6.Left = ctrl.Left - 30
                                        triangle39_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this orientation, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        ' As in the first orientation, this mismatch exits before
                                        ' anything was disabled, so Enabled is left unchanged.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The tile further left must sit at exactly Left - 30 and the same Top. It is read by
            ' its d edge, accepted for couleur 1 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same above-neighbour test as in the first orientation, storing into
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated after the left snap; like the first one, it runs
            ' even when trg2 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows are chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h, following the same sign rules as the first form.
            If trg2 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' This is subtraction with the larger first. For example, a neighbour g value
                    ' of 7 against chiffre1d 3 gives 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                ' The second row exists only if a tile sat exactly 30 pixels left of the snapped
                ' position with a matching d edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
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
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                ' The prefix rule is the same as in the first form: only rows that were filled get
                ' the nombrechiffre prefix.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The third orientation is tried only when neither side orientation snapped. Here
        ' triangle39_6 is placed 53 pixels below a placed odd tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The b suffix is read from the tile above, whose b edge touches
                                ' this tile's h side, so its number pairs with chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is 53 pixels below the placed tile, with 10 pixels of
                                ' tolerance each way. For example, with ctrl at Top 100 and Left
                                ' 200, a drop at Top 160 and Left 195 gives 7 and -5, so it snaps
                                ' to Top 153, Left 200.
                                If triangle39_6.Top - ctrl.Top - 53 <= 10 And triangle39_6.Top - ctrl.Top - 53 >= -10 And triangle39_6.Left - ctrl.Left <= 10 And triangle39_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_6.Top = ctrl.Top + 53
                                        triangle39_6.Left = ctrl.Left
                                        triangle39_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour must be at exactly Left - 30 and the same Top. It is read by its
            ' d edge, accepted for couleur 1 or 4, and sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' In this orientation the third check is the right neighbour at exactly Left + 30,
            ' read by its g edge and stored in chiffre4g and trh3. So here trh3 marks a side edge,
            ' not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle39_6.Left + 30 = ctrl3.Left And triangle39_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check runs again for the position reached by the downward snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d, following the same sign rules as before.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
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
                ' The third row of this form comes from the right neighbour, so it pairs chiffre4g
                ' with this tile's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                If trd3 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' This covers a drop that snapped in no orientation, including drops at or below the
        ' socle1 guard line and drops outside every window. The tile returns to triangle39_1's
        ' position, and Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_6.Top = triangle39_1.Top
            triangle39_6.Left = triangle39_1.Left
        End If
        ' The counter counts accepted drops only. Every rejection leaves through Exit Sub before
        ' reaching here, and a drop with no snap does not satisfy this test.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
