' Handles the release of the draggable triangle tile triangle26_2 on Panel1. It tries to snap the
' tile beside an already placed odd-numbered tile and checks that every touching side carries an
' accepted couleur code. It then opens a calculseul form that shows one arithmetic pair per
' touching side. Three placement cases are tried in order: tile right of the anchor, tile left of
' it, and tile below it; each runs only if the earlier ones found nothing, and each then scans for
' the snapped tile's two other possible neighbours. Class-level flags trg*, trd* and trh* record
' which sides matched, while the chiffre* fields carry side values from chiffrage into the form. A
' colour mismatch or an exact overlap sends the tile back to triangle26_1's position; a successful
' placement bumps compteurtriangle.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Positions are compared in pixels, with fixed offsets of 30 horizontally between side-by-side
    ''' tiles and 53 vertically between a tile and the one below it. The neighbour checks use exact
    ''' equality, so they can only succeed after the tile has been snapped onto one of these
    ''' offsets.
    ''' </summary>
    Private Sub triangle26_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_2.MouseUpEvent
        ' On a right-button release, this tile is hidden and triangle26_3 is shown in front. The
        ' placement detection below does not run for triangle26_2.
        If e.button = 2 Then
            triangle26_2.Visible = False
            triangle26_3.Visible = True
            triangle26_3.BringToFront()
            Exit Sub

        End If

        ' _mouseDown is cleared only for button 1. Any button value other than 2 still falls
        ' through to the placement detection below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '*************************  detection triangle *******************************
        trg1 = 0
        ' The nine flags are class-level fields rather than locals, so all of them are zeroed on
        ' every release. A flag left at 1 by an earlier drop would otherwise open a calculation
        ' form or shift the counter for this drop.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '***************chiffre depot ****************
        chiffre1g = 4
        ' chiffre1g, chiffre1d and chiffre1h are this tile's own side values, fixed at 4, 5 and 8.
        ' Each one is later paired with the value chiffrage reports for the facing side of a
        ' neighbour.
        chiffre1d = 5
        chiffre1h = 8

        ' Phase one covers the tile placed to the right of an anchor. A name is built for every
        ' index 1 to 61, and for each name the whole Panel1.Controls collection is scanned, giving
        ' 183 full scans per phase.
        For a = 1 To 61
            ' Step 2 yields only the suffixes 1, 3 and 5, so only the odd-numbered tiles are
            ' considered as anchors here and in every neighbour scan.
            For b = 1 To 5 Step 2


                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' For Each over Panel1.Controls visits only the panel's direct children, so a tile
                ' nested inside another container is never matched by name.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The Top test accepts a drop only
                        ' if it sits above socle1.Top minus one tile height; a lower drop matches
                        ' nothing here and ends at the final return to triangle26_1.
                        If (ctrl.Enabled = False) And (triangle26_2.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", and
                            ' length 12 simply takes whatever remains, so triangle12_3 gives
                            ' couleur1 = "coul12_3d". couleur_triangle is called with couleur1
                            ' set, and couleur is tested right after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' Tolerance window of plus or minus 10 px on both axes around the slot
                            ' 30 px right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' a drop at Left 135, Top 195 give 135 − 130 = 5 and 195 − 200 = −5,
                            ' so the drop is accepted.
                            If (triangle26_2.Top - ctrl.Top <= 10) And (triangle26_2.Top - ctrl.Top >= -10) And (triangle26_2.Left - (ctrl.Left + 30) <= 10) And (triangle26_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's facing side must read 1 or 4. The value 4 is
                                ' accepted by every side test in this handler, whatever the side.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is given the same coulA_Bd name before chiffrage is
                                    ' called, and chiffred is read immediately afterwards as the
                                    ' anchor's value for the first pair.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping onto the exact slot is what lets the exact-equality
                                    ' neighbour tests below match. Enabled = False marks this tile
                                    ' as placed, the same marker the scans use for every other
                                    ' tile.
                                    triangle26_2.Top = ctrl.Top
                                    triangle26_2.Left = ctrl.Left + 30
                                    triangle26_2.Enabled = False
                                    ' The loops keep running after a match. A later anchor whose
                                    ' window also contains the snapped tile would snap it again
                                    ' and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to where triangle26_1
                                    ' sits. The handler then ends with no form and no counter
                                    ' change.
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next

        Next
        ' Second neighbour for phase one: a placed odd tile whose Left is exactly 30 px right of
        ' the snapped tile, on the same Top. It is checked on its g code.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                ' The g code of this neighbour is tested because it is the side
                                ' facing the snapped tile's chiffre1d side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' With the tile snapped to Left 130, Top 200, only a tile at
                                ' exactly Left 160, Top 200 qualifies here. No tolerance applies
                                ' at this step.
                                If (triangle26_2.Left + 30) = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffre3g becomes the left operand candidate of the
                                        ' form's second row, opposite chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already snapped and disabled in the first
                                        ' scan, so the revert also restores Enabled to make the
                                        ' tile draggable again.
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next

            Next
        End If
        ' Third neighbour: a placed odd tile exactly 53 px higher at the same Left. Its b code
        ' must be 2 or 4. With the tile at Top 200, the neighbour must sit at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If (triangle26_2.Top - 53) = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre4b feeds the form's third row, opposite
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same revert as the other neighbour mismatches: position
                                        ' back to triangle26_1, Enabled restored, no form opened.
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' Overlap test against placed even-numbered tiles with suffixes 2, 4 and 6, the group
        ' triangle26_2 itself belongs to, hence the name exclusion. It runs whether or not phase
        ' one matched, and an exact position clash undoes the placement before any form opens.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' Only an identical Top and Left counts as a clash. Because placed
                            ' tiles sit on snapped offsets, an unsnapped drop position will rarely
                            ' equal one exactly.
                            If (triangle26_2.Top = ctrl4.Top) And (triangle26_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_2" Then
                                triangle26_2.Enabled = True
                                triangle26_2.Top = triangle26_1.Top
                                triangle26_2.Left = triangle26_1.Left
                                triangle26_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'lancement du calcul 
        If trg1 = 1 Then

            ' One calculseul form is opened per successful phase. chiffre1/chiffre2 with signe1
            ' hold the anchor pair, chiffre3/chiffre4 with signe2 the second neighbour, and
            ' chiffre5/chiffre6 with signe3 the third.
            Dim calculseul1 As New calculseul ' Load the Form.
            calculseul1.Show() ' Display it.
            ' operation selects the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves this row exactly as calculseul creates it.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. Example: chiffre2d
                ' = 3 against chiffre1g = 4 shows 4 − 3 rather than 3 − 4. Equal values take the
                ' Else branch, which displays the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If


                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, and since Rnd returns a value in [0,
                ' 1), Int(2 * Rnd() + 1) is 1 or 2. The factor order is therefore a coin flip,
                ' drawn separately for each row.
                Randomize()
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

                ' Division also puts the greater operand first. Example: 8 and 4 show as 8 : 4,
                ' never 4 : 8.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = ":"

            End If

            ' The second row pairs chiffre3g with this tile's chiffre1d and uses the same ordering
            ' rules per operation as the first row.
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

            ' The third row pairs chiffre4b from the tile above with this tile's chiffre1h.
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

            ' Rows without a neighbour are filled with "/" and their result box is disabled, so
            ' only rows for matched sides can be answered.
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
            ' With only the anchor pair present there is nothing to add up, so total is blanked
            ' and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each filled row get nombrechiffre
            ' followed by " x"; for example 3 gives "3 x". Rows left at "/" keep their m labels as
            ' created.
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

        ' Phase two runs only when phase one placed nothing. Here the tile sits left of the
        ' anchor, so the anchor's g code is tested and the snap slot is 30 px to the anchor's
        ' left.
        If trg1 = 0 Then

            '*************************** detection gauche ***********************

            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same placed-tile and height guard as in phase one; a drop too low is
                            ' skipped in this phase as well.
                            If (ctrl.Enabled = False) And (triangle26_2.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' Example: anchor at Left 100, Top 200 and a drop at Left 65, Top
                                ' 210 give 65 − 70 = −5 and 210 − 200 = 10. Both fall inside the
                                ' window, so the tile snaps to Left 70, Top 200.
                                If ((triangle26_2.Top - ctrl.Top <= 10) And (triangle26_2.Top - ctrl.Top >= -10)) And (triangle26_2.Left - (ctrl.Left - 30) <= 10) And (triangle26_2.Left - (ctrl.Left - 30) >= -10) Then
                                    If (couleur = 3) Or (couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        ' chiffre2g holds the anchor's value for the first row,
                                        ' opposite this tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle26_2.Top = ctrl.Top
                                        triangle26_2.Left = ctrl.Left - 30
                                        triangle26_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this phase and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' Second neighbour for phase two: a placed odd tile exactly 30 px left of the snapped
            ' tile on the same Top. Its d code must be 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle26_2.Left - 30) = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next

                Next
            End If

            ' Third neighbour, as in phase one: exactly 53 px higher at the same Left, checked on
            ' its b code. It writes the shared chiffre4b field.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle26_2.Top - 53) = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                        If (couleur = 2 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' Any neighbour mismatch undoes the snap, restores
                                            ' Enabled and leaves before the overlap test and the
                                            ' form.
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If


            ' The same overlap test against placed even tiles, run after phase two's neighbour
            ' scans.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle26_2.Top = ctrl4.Top) And (triangle26_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    triangle26_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The phase-two form pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h, using the same sign and ordering rules as phase one.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul ' Load the Form.
                calculseul2.Show() ' Display it.
                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 against chiffre1d = 5 shows 7 − 5. A neighbour value
                    ' of 2 would show 5 − 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If

                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is an independent coin flip for this row's factor order; the other rows
                    ' draw their own.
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

                ' The second row is filled only when the left neighbour matched.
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

                ' The third row is filled only when the tile above matched.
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

                ' Missing neighbours blank their rows and disable the matching result boxes, as in
                ' phase one.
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
                ' The total is disabled only when both extra rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as phase one: only filled rows are
                ' labelled.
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
        ' Phase three runs only when neither earlier phase placed the tile. Here the tile sits
        ' below an anchor, so the anchor's b code is tested and the snap slot is 53 px lower at
        ' the same Left.
        If trg1 = 0 And trg2 = 0 Then

            '*************************** detection bas ***********************
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (triangle26_2.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' Example: anchor at Top 200, Left 100 and a drop at Top 258, Left
                                ' 96 give 258 − 200 − 53 = 5 and 96 − 100 = −4, so the tile snaps
                                ' to Top 253, Left 100.
                                If (triangle26_2.Top - ctrl.Top - 53 <= 10) And (triangle26_2.Top - ctrl.Top - 53 >= -10) And ((triangle26_2.Left - ctrl.Left <= 10) And (triangle26_2.Left - ctrl.Left >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()

                                        ' chiffre2b is paired with this tile's chiffre1h in the
                                        ' first row.
                                        chiffre2b = chiffreb
                                        triangle26_2.Top = ctrl.Top + 53
                                        triangle26_2.Left = ctrl.Left
                                        triangle26_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' In this phase the two extra neighbours are the left and right ones, because the
            ' anchor itself occupies the position above. The left neighbour sits exactly 30 px
            ' left, and its d code must be 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If (triangle26_2.Left - 30) = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' row.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If

                        Next

                    Next


                Next
            End If

            ' The right neighbour sits exactly 30 px right on the same Top, and its g code must be
            ' 3 or 4.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle26_2.Left + 30) = ctrl3.Left And triangle26_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            ' chiffre4g is paired with chiffre1d in the third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next

                    Next


                Next
            End If

            ' The same overlap test against placed even tiles, run after phase three's neighbour
            ' scans.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle26_2.Top = ctrl4.Top) And (triangle26_2.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    triangle26_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The phase-three form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul ' Load the Form.
                calculseul3.Show() ' Display it.
                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 9 against chiffre1h = 8 shows 9 − 8. A value of 6 would
                    ' show 8 − 6.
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

                ' The second row is filled only when the left neighbour matched.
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

                ' The third row is filled only when the right neighbour matched.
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

                ' Rows without a neighbour become "/" with their result boxes disabled.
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

                ' The multiplier labels are applied to the filled rows only.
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
        ' No phase placed the tile, including every drop at or below the socle1 limit, so it goes
        ' back to triangle26_1's position. Enabled was not changed on this path, so nothing needs
        ' restoring.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_2.Top = triangle26_1.Top
            triangle26_2.Left = triangle26_1.Left
        End If
        ' Only completed placements reach this point. Mismatch and overlap exits return earlier,
        ' so they never change compteurtriangle, which is shown as text in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
