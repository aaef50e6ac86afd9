' Handles the release of the dragged tile triangle11_4 on Panel1 by trying three placements in
' turn: to the right of a placed odd-numbered tile, then to its left, then below it. The first
' placement that lands is used. A drop is rejected when a touching side code does not match, or
' when another placed even-numbered tile already sits on that spot. Each contact records the
' number on the touching side through shared fields filled by couleur_triangle and chiffrage,
' whose inputs must be assigned just before each call. A successful placement opens a new
' calculseul form with one to three number pairs and the operator picked by operation, and bumps
' the placed-tile counter. Rejected or unmatched drops send the tile back to triangle11_1's
' position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler returns nothing, so its whole result lives in the tile's Top, Left and Enabled
    ''' and in shared form fields. Enabled = False is what marks a tile as placed, and every anchor
    ''' and overlap scan below only looks at disabled tiles.
    ''' </summary>
    Private Sub triangle11_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_4.MouseUpEvent
        ' The right button hides this tile and shows triangle11_5 on top in its place. The drop
        ' checks below do not run for triangle11_4.
        If e.button = 2 Then
            triangle11_4.Visible = False
            triangle11_5.Visible = True
            triangle11_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. A release of any other button except the
        ' right one still runs the drop checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Flags with suffix 1, 2 and 3 belong to the first, second and third placement attempt.
        ' trgN marks the main anchor, while trdN and trhN mark the optional extra contacts that
        ' fill rows 2 and 3 of the calculseul form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's own sides. Each is paired with the number of
        ' the neighbour side it touches: chiffre1g with a tile on its left, chiffre1d with one on
        ' its right, and chiffre1h with one above.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5
        ' First attempt: put the tile to the right of an anchor. Names use a = 1..61 and odd b =
        ' 1, 3, 5, so only odd-numbered tiles can be anchors. Each name costs a full pass over
        ' Panel1.Controls, which makes 183 passes per scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt as text on every loop step and compared with ctrl.Name. A
                ' control whose name follows no such pattern is simply never matched.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The anchor must already be placed, and the release must be higher than
                        ' socle1.Top minus one tile height. A drop lower than that line is never
                        ' snapped by this scan, but the overlap check below still runs.
                        If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so
                            ' triangle12_3 gives the key "coul12_3d". couleur_triangle takes no
                            ' arguments and couleur is read right after it, so couleur1 must be
                            ' set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance window is ±10 px on both axes around the slot at
                            ' ctrl.Left + 30 and the same Top. Example: an anchor at Left 200, Top
                            ' 100 and a release at Left 236, Top 93 give 236 - 230 = 6 and 93 -
                            ' 100 = -7. Both are within range, so the tile snaps.
                            If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And (triangle11_4.Left - (ctrl.Left + 30) <= 10 And triangle11_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d side must carry code 3 or 4. Any other code
                                ' rejects the drop outright; the left and lower placements are not
                                ' tried then.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes no arguments. It works from the key
                                    ' just put in chiffre, and its result is read from chiffred on
                                    ' the next line.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact slot, because the neighbour, above and
                                    ' overlap checks further down compare positions with strict
                                    ' equality and would miss an unsnapped tile.
                                    triangle11_4.Top = ctrl.Top
                                    triangle11_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The loops keep going
                                    ' after a match, so the remaining names are still compared
                                    ' against the snapped position.
                                    triangle11_4.Enabled = False
                                    ' trg1 = 1 gates the two extra contact scans, blocks the
                                    ' second and third attempts, and leads to the form being
                                    ' opened.
                                    trg1 = 1
                                Else
                                    ' On a code mismatch the tile returns to triangle11_1's spot.
                                    ' Enabled is not touched here, since this branch is reached
                                    ' before this anchor's snap disables the tile.
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour check: a placed odd tile exactly 30 px to the right at the same Top
        ' must show code 1 or 4 on its g side. A match adds row 2; a mismatch undoes the
        ' placement. Having no neighbour is accepted and leaves trd1 at 0.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key now ends in "g", so couleur_triangle and chiffrage look
                                ' at the neighbour's g side rather than its d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the tile was snapped above. A
                                ' neighbour that is off by even one pixel is treated as absent.
                                If triangle11_4.Left + 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is shown later in row 2 against chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        ' The tile is re-enabled because it was disabled when it
                                        ' snapped. Left disabled, it would count as a placed tile
                                        ' in later scans and drops.
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Check above: a placed odd tile whose Top is exactly 53 px higher at the same Left must
        ' show code 2 or 4 on its b side. A match adds row 3, pairing chiffre4b with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 px is the vertical step between rows, just as 30 px is the
                                ' horizontal step between neighbours in the checks above.
                                If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on even-numbered tiles (suffix 2, 4, 6): if another placed one sits at
        ' exactly this Top and Left, the drop is undone. It runs whether or not the first attempt
        ' snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle11_4 belongs to this
                            ' even-numbered set. Once snapped and disabled, it would otherwise
                            ' match itself and always be rejected.
                            If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                triangle11_4.Enabled = True
                                triangle11_4.Top = triangle11_1.Top
                                triangle11_4.Left = triangle11_1.Left
                                triangle11_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Build the exercise form. A new calculseul is created and shown for each successful drop,
        ' and its fields are filled after Show. Row 1 pairs the anchor's d number (chiffre2d) with
        ' this tile's g number (chiffre1g).
        If trg1 = 1 Then
            Dim calculseul1 = New calculseul()
            calculseul1.Show()
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : whichever value compares greater goes first, so 3 and 8 appear as 8
                ' - 3 or 8 : 3. On a tie the Else branch puts chiffre1g first, which shows the
                ' same digits.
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
                ' Int(2 * Rnd() + 1) yields only 1 or 2, since Rnd is in [0, 1). For example, Rnd
                ' 0.73 gives Int(2.46) = 2, which puts this tile's number first. The order of a
                ' multiplication is a coin flip, not based on size.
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
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 uses the right-hand neighbour's g number against this tile's d number, with
            ' the same ordering rules per operator as row 1.
            If trd1 = 1 Then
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
            ' Row 3 uses the b number of the tile above against this tile's h number.
            If trh1 = 1 Then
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
            ' A row with no contact is blanked with "/" and its answer box disabled, so the form
            ' shows only pairs that actually touch.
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
            ' With only row 1 present, the total box is disabled too. A total is asked for only
            ' when at least two rows exist.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row's m labels get nombrechiffre followed by "
            ' x", for example "3 x" when nombrechiffre is 3. Unused rows keep their labels
            ' unchanged.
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
        ' Second attempt, run only when the first found no anchor: put the tile to the left of an
        ' anchor at ctrl.Left - 30. This needs code 1 or 4 on the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 px window, now centred on ctrl.Left - 30.
                                ' Example: an anchor at Left 200 and a release at Left 175 give
                                ' 175 - 170 = 5, which is within range.
                                If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left - 30) <= 10 And triangle11_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_4.Top = ctrl.Top
                                        triangle11_4.Left = ctrl.Left - 30
                                        triangle11_4.Enabled = False
                                        ' trg2 blocks the third attempt and opens the form for
                                        ' this placement. gauche is set to 1 only on this path.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        ' A g-side mismatch exits here, before the tile is
                                        ' disabled, so it stays enabled back at triangle11_1's
                                        ' spot.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour check: a placed odd tile exactly 30 px to the left must show 3
            ' or 4 on its d side. It supplies row 2 as chiffre3d against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The above check is the same as in the first attempt and feeds row 3 with chiffre4b
            ' against chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again for this attempt's position, including when nothing
            ' snapped here.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's g number (chiffre2g) with this tile's d number (chiffre1d).
            ' Rows 2 and 3 follow the first form, using the left neighbour and the tile above.
            If trg2 = 1 Then
                Dim calculseul2 = New calculseul()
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
                ' Row 2 pairs chiffre3d from the left neighbour with chiffre1g.
                If trd2 = 1 Then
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
                ' Unused rows are blanked, and the total disabled, by the same rules as the first
                ' form.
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
        ' Third attempt, run only when neither side placement found an anchor: put the tile
        ' directly below an anchor, 53 px lower at the same Left. The anchor's b side must show 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. An anchor at Top 100 and
                                ' a release at Top 160 give 160 - 100 - 53 = 7, which is within
                                ' ±10, so the tile snaps to Top 153.
                                If triangle11_4.Top - ctrl.Top - 53 <= 10 And triangle11_4.Top - ctrl.Top - 53 >= -10 And (triangle11_4.Left - ctrl.Left <= 10 And triangle11_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The anchor's b number is stored as chiffre2b and later
                                        ' paired with this tile's h number (chiffre1h) in row 1.
                                        triangle11_4.Top = ctrl.Top + 53
                                        triangle11_4.Left = ctrl.Left
                                        triangle11_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour in the lower position: its d side must show 3 or 4, giving row 2
            ' as chiffre3d against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour in the lower position: its g side must show 1 or 4. Here it
            ' fills trh3 and row 3 (chiffre4g against chiffre1d) instead of an above contact,
            ' since the anchor itself is above the tile.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle11_4.Left + 30 = ctrl3.Left And triangle11_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again for the lower position before any form is opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h. The blanking and label rules below match the
            ' other two forms.
            If trg3 = 1 Then
                Dim calculseul3 = New calculseul()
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
                ' Row 2 pairs chiffre3d from the left neighbour with chiffre1g.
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
                ' Row 3 pairs chiffre4g from the right neighbour with chiffre1d, the reverse of
                ' the right-hand contact in the first attempt.
                If trh3 = 1 Then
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
                    ElseIf operation = 3 Then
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
        ' No attempt set its anchor flag, so the tile goes back to triangle11_1's position. This
        ' also covers releases below the socle1 line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_4.Top = triangle11_1.Top
            triangle11_4.Left = triangle11_1.Left
        End If
        ' Any successful placement adds one placed tile and shows the running total in compteur.
        ' Rejected drops have already exited, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
