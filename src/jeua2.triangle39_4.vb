' Decides where tile triangle39_4 lands when the mouse is released over Panel1, and builds an
' arithmetic exercise from the sides it touches. Three placements are tried in order: right of a
' placed tile, left of one, then below one. Each later placement runs only if no earlier one
' matched, so one drop opens at most one calculseul form. Neighbour colours come from couleur
' after couleur_triangle runs with couleur1 set, and neighbour numbers come from chiffrage after
' chiffre is set. A colour mismatch, or an overlap with a placed even-numbered tile, sends the
' tile back to triangle39_1's position and exits; a success increments the counter shown in
' compteur.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs once per mouse release on triangle39_4. Placed tiles are recognised only by Enabled =
    ''' False. Side neighbours are exactly 30 px apart horizontally, and a tile below another sits
    ''' exactly 53 px lower at the same Left.
    ''' </summary>
    Private Sub triangle39_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_4.MouseUpEvent
        ' Right button swaps this tile for triangle39_5, shown at the front. The placement checks
        ' below do not run for triangle39_4.
        If e.button = 2 Then
            triangle39_4.Visible = False : triangle39_5.Visible = True
            triangle39_5.BringToFront()
            ' Leaving here skips the flag reset, the placement checks and the counter, so a right
            ' click never counts as a move.
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown; any other button value except 2 still runs the
        ' placement checks below with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False

        ' Per-drop flags, one set per branch: trg marks that the branch's first placement
        ' succeeded, and trd and trh mark its second and third touching sides. They must start at
        ' 0, because the later branches, the form rows and the counter are all chosen by testing
        ' them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Fixed numbers on this tile's three sides. A left neighbour's d number is paired with g
        ' (9), a right neighbour's g number with d (6), and the b number of the tile above with h
        ' (3).
        chiffre1g = 9 : chiffre1d = 6 : chiffre1h = 3

        ' First placement: scan the 183 names triangle1_1 to triangle61_5 with odd suffixes 1, 3
        ' and 5, and look each up in Panel1.Controls; names with no control are simply not found.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The scan does not stop at a match. A later control within range is tested
                ' against the already snapped position, and with several accepted matches the last
                ' one sets chiffre2d.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed, and only while this tile is above
                        ' the base by more than one tile height. For example, with socle1.Top =
                        ' 500 and a height of 53, Top must be less than 447.
                        If ctrl.Enabled = False And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_3" gives the key "coul12_3d". The trailing d, g or b
                            ' names the side whose colour is read from couleur once
                            ' couleur_triangle returns.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Match directly to the right of ctrl within 10 px on both axes.
                            ' Example: ctrl at Left 100 and Top 200 with the tile dropped at Left
                            ' 135 and Top 195 gives 135 - 130 = 5 and 195 - 200 = -5, so it
                            ' matches.
                            If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 And triangle39_4.Left - (ctrl.Left + 30) <= 10 And triangle39_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Side d accepts colour 3 or 4; side g accepts 1 or 4, and side b
                                ' accepts 2 or 4, so colour 4 fits every side in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre set to the same key as the
                                    ' colour lookup; its result is read from chiffred and copied
                                    ' to chiffre2d before any further chiffrage call.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is required, because the
                                    ' side-neighbour and overlap checks below compare positions
                                    ' with exact equality rather than the 10 px tolerance.
                                    ' Disabling marks the tile as placed, the same mark these
                                    ' scans rely on.
                                    triangle39_4.Top = ctrl.Top : triangle39_4.Left = ctrl.Left + 30 : triangle39_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A tile in range with the wrong colour rejects the whole
                                    ' drop. The tile returns to its resting place at
                                    ' triangle39_1's position, and no form or counter update
                                    ' follows.
                                    triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side of the first placement: a placed odd tile exactly 30 px further right at the
        ' same Top must show colour 1 or 4 on its g side. With the tile snapped at Left 130, only
        ' a tile at Left 160 qualifies.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle39_4.Left + 30) = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's number, later paired with this
                                        ' tile's d number (6) in the form's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the tile, undoing the
                                        ' placed mark set by the snap, because the tile is sent
                                        ' back to its resting place.
                                        triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed odd tile exactly 53 px above at the same Left must show colour 2 or
        ' 4 on its b side. A tile at Top 200 matches one at Top 147. Its number goes to chiffre4b
        ' for pairing with chiffre1h (3).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even-numbered tiles (suffixes 2, 4, 6). If a placed one sits exactly
        ' at this tile's position, the drop is undone and the handler exits even when every side
        ' check passed, so no form opens and no move is counted. When trg1 is 0 the tile has not
        ' moved, and this tests the drop point itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle39_4 has an even suffix and so is in this set; the name test
                            ' keeps it from matching itself.
                            If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                triangle39_4.Enabled = True : triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'marché vers la gauche de triangle39_4 + triangle39_4 choisi pour commencer
        If trg1 = 1 Then
            ' One calculseul form per successful drop. Rows 1 to 3 (chiffre1/chiffre2,
            ' chiffre3/chiffre4, chiffre5/chiffre6 with signe1 to signe3) each hold one touching
            ' pair. operation selects + (1), - (2), x (3) or : (4); any other value writes no
            ' numbers or sign into a matched row.
            Dim resultalain As New calculseul
            resultalain.Show()
            ' For +, the neighbour's number always goes first, so 4 and 9 show as 4 + 9.
            If operation = 1 Then
                resultalain.chiffre1.Text = chiffre2d
                resultalain.chiffre2.Text = chiffre1g
                resultalain.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For -, the larger number goes first, so the difference is not negative:
                ' chiffre2d = 4 and chiffre1g = 9 show as 9 - 4. On a tie the Else branch runs,
                ' which shows the same value in both slots.
                If chiffre2d > chiffre1g Then
                    resultalain.chiffre1.Text = chiffre2d
                    resultalain.chiffre2.Text = chiffre1g
                Else
                    resultalain.chiffre1.Text = chiffre1g
                    resultalain.chiffre2.Text = chiffre2d
                End If
                resultalain.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. The order of the
                ' two factors is therefore random, and 1 puts the neighbour's number first.
                ' Randomize without an argument reseeds from the system timer.
                Randomize() : mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    resultalain.chiffre1.Text = chiffre2d
                    resultalain.chiffre2.Text = chiffre1g
                Else
                    resultalain.chiffre1.Text = chiffre1g
                    resultalain.chiffre2.Text = chiffre2d
                End If
                resultalain.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its pair like subtraction, larger first, so 9 and 4 show as 9 :
                ' 4.
                If chiffre2d > chiffre1g Then
                    resultalain.chiffre1.Text = chiffre2d
                    resultalain.chiffre2.Text = chiffre1g
                Else
                    resultalain.chiffre1.Text = chiffre1g
                    resultalain.chiffre2.Text = chiffre2d
                End If
                resultalain.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with this tile's d number, using the same ordering rules per operation as the first
            ' row.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultalain.chiffre3.Text = chiffre3g
                    resultalain.chiffre4.Text = chiffre1d
                    resultalain.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultalain.chiffre3.Text = chiffre3g
                        resultalain.chiffre4.Text = chiffre1d
                    Else
                        resultalain.chiffre3.Text = chiffre1d
                        resultalain.chiffre4.Text = chiffre3g
                    End If
                    resultalain.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so in one form the first and second
                    ' multiplication rows can be ordered differently.
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultalain.chiffre3.Text = chiffre3g
                        resultalain.chiffre4.Text = chiffre1d
                    Else
                        resultalain.chiffre3.Text = chiffre1d
                        resultalain.chiffre4.Text = chiffre3g
                    End If
                    resultalain.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultalain.chiffre3.Text = chiffre3g
                        resultalain.chiffre4.Text = chiffre1d
                    Else
                        resultalain.chiffre3.Text = chiffre1d
                        resultalain.chiffre4.Text = chiffre3g
                    End If
                    resultalain.signe2.Text = ":"
                End If
            End If
            ' The third row comes from the tile above and pairs chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultalain.chiffre5.Text = chiffre4b
                    resultalain.chiffre6.Text = chiffre1h
                    resultalain.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultalain.chiffre5.Text = chiffre4b
                        resultalain.chiffre6.Text = chiffre1h
                    Else
                        resultalain.chiffre5.Text = chiffre1h
                        resultalain.chiffre6.Text = chiffre4b
                    End If
                    resultalain.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultalain.chiffre5.Text = chiffre4b
                        resultalain.chiffre6.Text = chiffre1h
                    Else
                        resultalain.chiffre5.Text = chiffre1h
                        resultalain.chiffre6.Text = chiffre4b
                    End If
                    resultalain.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultalain.chiffre5.Text = chiffre4b
                        resultalain.chiffre6.Text = chiffre1h
                    Else
                        resultalain.chiffre5.Text = chiffre1h
                        resultalain.chiffre6.Text = chiffre4b
                    End If
                    resultalain.signe3.Text = ":"
                End If
            End If
            ' A row with no touching side is filled with "/" and its answer box disabled, so it
            ' cannot be answered.
            If trd1 = 0 Then
                resultalain.chiffre3.Text = "/"
                resultalain.chiffre4.Text = "/"
                resultalain.resultat2.Text = "/"
                resultalain.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultalain.chiffre5.Text = "/"
                resultalain.chiffre6.Text = "/"
                resultalain.resultat3.Text = "/"
                resultalain.resultat3.Enabled = False
            End If
            ' When neither extra side matched, total is disabled too, leaving only the first row
            ' to answer.
            If trd1 = 0 And trh1 = 0 Then
                resultalain.total.Text = "/"
                resultalain.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels m1 to m6 of filled rows read nombrechiffre
            ' followed by " x". Rows left as "/" get no label.
            If chiffremultiple = 1 Then
                resultalain.m1.Text = nombrechiffre & " x"
                resultalain.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultalain.m3.Text = nombrechiffre & " x"
                    resultalain.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultalain.m5.Text = nombrechiffre & " x"
                    resultalain.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only if no placed tile accepted this one on its right. The tile
        ' must now lie within 10 px of (ctrl.Left - 30, ctrl.Top), directly left of a placed odd
        ' tile whose g side shows colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100 and the tile dropped at Left 64 gives
                                ' 64 - 70 = -6, within range, so it snaps to Left 70.
                                If triangle39_4.Top - ctrl.Top <= 10 And triangle39_4.Top - ctrl.Top >= -10 And triangle39_4.Left - (ctrl.Left - 30) <= 10 And triangle39_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The right neighbour's g number, paired in the form with
                                        ' this tile's d number (6).
                                        chiffre2g = chiffreg
                                        triangle39_4.Top = ctrl.Top : triangle39_4.Left = ctrl.Left - 30 : triangle39_4.Enabled = False
                                        trg2 = 1 : gauche = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile snapped, a placed tile exactly 30 px to its left must show colour 3 or
            ' 4 on its d side. Its number goes to chiffre3d for pairing with chiffre1g (9).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle39_4.Left - 30) = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first branch, a mismatch after the snap
                                            ' re-enables the tile before sending it back.
                                            triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile above is checked exactly as in the first branch, filling chiffre4b and
            ' setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle39_4.Top - 53 = ctrl3.Top And triangle39_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for this branch. It runs even when trg2 is 0, in which
            ' case it tests the unmoved drop point.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True : triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'marché vers la gauche de triangle39_4 + triangle39_4 choisi de continuer
            If trg2 = 1 Then
                ' Same form layout as the first branch, but the first row pairs the right
                ' neighbour (chiffre2g) with chiffre1d, and the second row pairs the left
                ' neighbour (chiffre3d) with chiffre1g.
                Dim resultalainu As New calculseul
                resultalainu.Show()
                If operation = 1 Then
                    resultalainu.chiffre1.Text = chiffre2g
                    resultalainu.chiffre2.Text = chiffre1d
                    resultalainu.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 8 and chiffre1d = 6 show as 8 - 6.
                    If chiffre2g > chiffre1d Then
                        resultalainu.chiffre1.Text = chiffre2g
                        resultalainu.chiffre2.Text = chiffre1d
                    Else
                        resultalainu.chiffre1.Text = chiffre1d
                        resultalainu.chiffre2.Text = chiffre2g
                    End If
                    resultalainu.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultalainu.chiffre1.Text = chiffre2g
                        resultalainu.chiffre2.Text = chiffre1d
                    Else
                        resultalainu.chiffre1.Text = chiffre1d
                        resultalainu.chiffre2.Text = chiffre2g
                    End If
                    resultalainu.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultalainu.chiffre1.Text = chiffre2g
                        resultalainu.chiffre2.Text = chiffre1d
                    Else
                        resultalainu.chiffre1.Text = chiffre1d
                        resultalainu.chiffre2.Text = chiffre2g
                    End If
                    resultalainu.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultalainu.chiffre3.Text = chiffre3d
                        resultalainu.chiffre4.Text = chiffre1g
                        resultalainu.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultalainu.chiffre3.Text = chiffre3d
                            resultalainu.chiffre4.Text = chiffre1g
                        Else
                            resultalainu.chiffre3.Text = chiffre1g
                            resultalainu.chiffre4.Text = chiffre3d
                        End If
                        resultalainu.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultalainu.chiffre3.Text = chiffre3d
                            resultalainu.chiffre4.Text = chiffre1g
                        Else
                            resultalainu.chiffre3.Text = chiffre1g
                            resultalainu.chiffre4.Text = chiffre3d
                        End If
                        resultalainu.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultalainu.chiffre3.Text = chiffre3d
                            resultalainu.chiffre4.Text = chiffre1g
                        Else
                            resultalainu.chiffre3.Text = chiffre1g
                            resultalainu.chiffre4.Text = chiffre3d
                        End If
                        resultalainu.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultalainu.chiffre5.Text = chiffre4b
                        resultalainu.chiffre6.Text = chiffre1h
                        resultalainu.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultalainu.chiffre5.Text = chiffre4b
                            resultalainu.chiffre6.Text = chiffre1h
                        Else
                            resultalainu.chiffre5.Text = chiffre1h
                            resultalainu.chiffre6.Text = chiffre4b
                        End If
                        resultalainu.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultalainu.chiffre5.Text = chiffre4b
                            resultalainu.chiffre6.Text = chiffre1h
                        Else
                            resultalainu.chiffre5.Text = chiffre1h
                            resultalainu.chiffre6.Text = chiffre4b
                        End If
                        resultalainu.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultalainu.chiffre5.Text = chiffre4b
                            resultalainu.chiffre6.Text = chiffre1h
                        Else
                            resultalainu.chiffre5.Text = chiffre1h
                            resultalainu.chiffre6.Text = chiffre4b
                        End If
                        resultalainu.signe3.Text = ":"
                    End If
                End If
                ' The unfilled rows and total are disabled under the same rules as in the first
                ' branch's form.
                If trd2 = 0 Then
                    resultalainu.chiffre3.Text = "/"
                    resultalainu.chiffre4.Text = "/"
                    resultalainu.resultat2.Text = "/"
                    resultalainu.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultalainu.chiffre5.Text = "/"
                    resultalainu.chiffre6.Text = "/"
                    resultalainu.resultat3.Text = "/"
                    resultalainu.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultalainu.total.Text = "/"
                    resultalainu.total.Enabled = False
                End If
                ' Labels follow the same rule as the first form: only rows with a matched side are
                ' labelled.
                If chiffremultiple = 1 Then
                    resultalainu.m1.Text = nombrechiffre & " x"
                    resultalainu.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultalainu.m3.Text = nombrechiffre & " x"
                        resultalainu.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultalainu.m5.Text = nombrechiffre & " x"
                        resultalainu.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'marché vers la droite de triangle39_4 + triangle39_4 choisi pour commencer

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, only when neither side placement matched. The tile must lie within
            ' 10 px of 53 px below a placed odd tile at the same Left, and that tile's b side must
            ' show colour 2 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 100 with the tile dropped at Top 158 gives
                                ' 158 - 100 - 53 = 5, within range, so the tile snaps to Top 153.
                                If triangle39_4.Top - ctrl.Top - 53 <= 10 And triangle39_4.Top - ctrl.Top - 53 >= -10 And (triangle39_4.Left - ctrl.Left <= 10 And triangle39_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper tile's b number, paired with this tile's h
                                        ' number (3) in the form's first row.
                                        chiffre2b = chiffreb
                                        triangle39_4.Top = ctrl.Top + 53 : triangle39_4.Left = ctrl.Left : triangle39_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left neighbour, exactly 30 px away at the same Top, must show colour 3 or 4 on
            ' its d side; its number is stored in chiffre3d for pairing with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle39_4.Left - 30) = ctrl2.Left And triangle39_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour at Left + 30 must show colour 1 or 4 on its g side. Its number
            ' goes to chiffre4g and sets trh3, so in this branch the third form row holds the
            ' right neighbour, not a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle39_4.Left + 30) = ctrl3.Left And triangle39_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs at the snapped position, or at the drop point when trg3 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_4.Top = ctrl4.Top And triangle39_4.Left = ctrl4.Left And ctrl4.Name <> "triangle39_4" Then
                                    triangle39_4.Enabled = True : triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left : triangle39_4.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'marché vers la droite de triangle39_4 + triangle39_4 choisi de continuer

            If trg3 = 1 Then
                ' The first row pairs the upper tile's b number with chiffre1h (3), the second the
                ' left neighbour's d number with chiffre1g (9), and the third the right
                ' neighbour's g number with chiffre1d (6).
                Dim resultalainud As New calculseul
                resultalainud.Show()
                If operation = 1 Then
                    resultalainud.chiffre1.Text = chiffre2b
                    resultalainud.chiffre2.Text = chiffre1h
                    resultalainud.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultalainud.chiffre1.Text = chiffre2b
                        resultalainud.chiffre2.Text = chiffre1h
                    Else
                        resultalainud.chiffre1.Text = chiffre1h
                        resultalainud.chiffre2.Text = chiffre2b
                    End If
                    resultalainud.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        resultalainud.chiffre1.Text = chiffre2b
                        resultalainud.chiffre2.Text = chiffre1h
                    Else
                        resultalainud.chiffre1.Text = chiffre1h
                        resultalainud.chiffre2.Text = chiffre2b
                    End If
                    resultalainud.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultalainud.chiffre1.Text = chiffre2b
                        resultalainud.chiffre2.Text = chiffre1h
                    Else
                        resultalainud.chiffre1.Text = chiffre1h
                        resultalainud.chiffre2.Text = chiffre2b
                    End If
                    resultalainud.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultalainud.chiffre3.Text = chiffre3d
                        resultalainud.chiffre4.Text = chiffre1g
                        resultalainud.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultalainud.chiffre3.Text = chiffre3d
                            resultalainud.chiffre4.Text = chiffre1g
                        Else
                            resultalainud.chiffre3.Text = chiffre1g
                            resultalainud.chiffre4.Text = chiffre3d
                        End If
                        resultalainud.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultalainud.chiffre3.Text = chiffre3d
                            resultalainud.chiffre4.Text = chiffre1g
                        Else
                            resultalainud.chiffre3.Text = chiffre1g
                            resultalainud.chiffre4.Text = chiffre3d
                        End If
                        resultalainud.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultalainud.chiffre3.Text = chiffre3d
                            resultalainud.chiffre4.Text = chiffre1g
                        Else
                            resultalainud.chiffre3.Text = chiffre1g
                            resultalainud.chiffre4.Text = chiffre3d
                        End If
                        resultalainud.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' chiffre4g is set only in this branch's right-neighbour check. It holds
                        ' the right neighbour's g number, here shown against this tile's d number
                        ' (6).
                        resultalainud.chiffre5.Text = chiffre4g
                        resultalainud.chiffre6.Text = chiffre1d
                        resultalainud.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultalainud.chiffre5.Text = chiffre4g
                            resultalainud.chiffre6.Text = chiffre1d
                        Else
                            resultalainud.chiffre5.Text = chiffre1d
                            resultalainud.chiffre6.Text = chiffre4g
                        End If
                        resultalainud.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            resultalainud.chiffre5.Text = chiffre4g
                            resultalainud.chiffre6.Text = chiffre1d
                        Else
                            resultalainud.chiffre5.Text = chiffre1d
                            resultalainud.chiffre6.Text = chiffre4g
                        End If
                        resultalainud.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultalainud.chiffre5.Text = chiffre4g
                            resultalainud.chiffre6.Text = chiffre1d
                        Else
                            resultalainud.chiffre5.Text = chiffre1d
                            resultalainud.chiffre6.Text = chiffre4g
                        End If
                        resultalainud.signe3.Text = ":"
                    End If
                End If
                ' The missing rows and total are disabled under the same rules as in the other two
                ' forms.
                If trd3 = 0 Then
                    resultalainud.chiffre3.Text = "/"
                    resultalainud.chiffre4.Text = "/"
                    resultalainud.resultat2.Text = "/"
                    resultalainud.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultalainud.chiffre5.Text = "/"
                    resultalainud.chiffre6.Text = "/"
                    resultalainud.resultat3.Text = "/"
                    resultalainud.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultalainud.total.Text = "/"
                    resultalainud.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    resultalainud.m1.Text = nombrechiffre & " x"
                    resultalainud.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultalainud.m3.Text = nombrechiffre & " x"
                        resultalainud.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultalainud.m5.Text = nombrechiffre & " x"
                        resultalainud.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'retour dans la boite triangle39_4

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No branch matched, so the tile returns to triangle39_1's position. It was never
            ' snapped or disabled on this path, so nothing else needs undoing.
            triangle39_4.Top = triangle39_1.Top : triangle39_4.Left = triangle39_1.Left
        End If

        'si un mouvement de triangle39_4 gauche droite bas
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only successful drops reach here, since every rejection left through Exit Sub. Each
            ' counts once, and compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
