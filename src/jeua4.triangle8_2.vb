' Handles the mouse release on the triangle8_2 tile. A right release swaps the tile for
' triangle8_3. Any other release tries to snap the tile next to a tile already placed in Panel1.
' It tries three anchors in a fixed order: right of a placed tile, then left of one, then below
' one, and each is tried only if the one before did not snap. After a snap it checks the other
' neighbours, rejects overlaps, opens a calculseul form, and counts the drop. A failed check sends
' the tile back to triangle8_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle8_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_2.MouseUpEvent
        ' The right button swaps this tile for triangle8_3. The placement checks below do not run
        ' after a right release.
        If (e.button = 2) Then
            ' Hiding this tile and bringing triangle8_3 to the front of the z-order keeps the
            ' swapped tile from being drawn under overlapping controls.
            triangle8_2.Visible = False
            triangle8_3.Visible = True
            triangle8_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with a button other than left or
        ' right, such as the middle one, still runs all the placement checks below and leaves
        ' _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which of the three anchor placements snapped. For each
        ' attempt, the matching trd and trh flags record whether its second and third neighbour
        ' was found. Together these flags decide which calculator rows are filled and which are
        ' shown as "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for this tile, each paired in the calculator with a neighbour's
        ' value. chiffre1g goes with the d value of a tile to its left, chiffre1d with the g value
        ' of a tile to its right, and chiffre1h with the b value of the tile above.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 1
        ' First attempt: put the tile 30 pixels right of a placed tile. Only odd-suffix names (_1,
        ' _3, _5) are scanned, which gives 61 x 3 = 183 names, and each name is found by walking
        ' all of Panel1.Controls. The scan does not stop at a match, so tiles met later are tested
        ' against the already snapped position.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed tile shows as Enabled = False. The height test lets the tile
                        ' snap only while its Top is more than one triangle1_1 height above
                        ' socle1. With, say, socle1.Top 400 and a height of 53, Top must be less
                        ' than 347.
                        If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur1 is set before
                            ' couleur_triangle() is called, and couleur is read right after the
                            ' call. chiffre and chiffrage() follow the same order, with chiffred,
                            ' chiffreg or chiffreb read right after.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The target is the same Top and 30 pixels right, with 10 pixels of
                            ' slack each way. For a tile at Top 100, Left 200, a drop at Top 105,
                            ' Left 236 is off by 5 and 6, so it snaps to Top 100, Left 230.
                            If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left + 30) <= 10 And triangle8_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 for the neighbour's d entry accept the join.
                                ' Any other code sends the tile back to triangle8_1 and ends the
                                ' handler, so no calculator opens and the counter stays unchanged.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, which lets the neighbour
                                    ' checks below compare with plain equality instead of the
                                    ' 10-pixel slack. Disabling the tile puts it in the same
                                    ' placed state these scans look for in other tiles.
                                    triangle8_2.Top = ctrl.Top
                                    triangle8_2.Left = ctrl.Left + 30
                                    triangle8_2.Enabled = False
                                    ' trg1 = 1 gates both neighbour checks and the calculator that
                                    ' follow. It also skips the second and third attempts.
                                    trg1 = 1
                                Else
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right neighbour check: a placed tile exactly 30 pixels to the right on the same Top must
        ' have g code 3 or 4. Its value goes into chiffre3g for calculator row 2. A mismatch
        ' undoes the snap, and this time also re-enables the tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' With the tile snapped at Top 100, Left 230, only a placed tile
                                ' at exactly Top 100, Left 260 counts here.
                                If triangle8_2.Left + 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Above neighbour check: a placed tile exactly 53 pixels higher at the same Left must have
        ' b code 2 or 4. Its value goes into chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' For a tile snapped at Top 100, Left 230, the tile above must sit
                                ' at exactly Top 47, Left 230.
                                If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the even-suffix tiles (_2, _4, _6): if one that is already placed
        ' sits at exactly this tile's spot, the drop is undone. triangle8_2 is itself an
        ' even-suffix tile and is disabled once it snaps, so its own name is excluded, or it would
        ' always match itself. This check runs even when trg1 is 0.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                triangle8_2.Enabled = True
                                triangle8_2.Top = triangle8_1.Top
                                triangle8_2.Left = triangle8_1.Left
                                triangle8_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful snap opens a new calculseul form. Row 1 (chiffre1, chiffre2, signe1)
        ' always pairs chiffre2d with chiffre1g. Rows 2 and 3 are filled only when their neighbour
        ' was found.
        If trg1 = 1 Then
            Dim cal As New calculseul
            cal.Show()

            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves row 1's texts untouched here.
            If (operation = 1) Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' For subtraction the larger value goes first, which keeps the result from going
                ' negative. With chiffre2d 3 and chiffre1g 7, the Else branch shows 7 - 3. Equal
                ' values also take the Else branch.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf (operation = 3) Then
                Randomize()
                ' Rnd() is at least 0 and below 1, so Int(2 * Rnd() + 1) is either 1 or 2. Rnd 0.3
                ' gives Int(1.6) = 1, which keeps chiffre2d first. Rnd 0.7 gives Int(2.4) = 2,
                ' which swaps the order. Randomize() reseeds from the system timer before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same larger-first order as subtraction. Nothing here checks
                ' that the pair divides evenly.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If (operation = 1) Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the value from the tile above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If (operation = 1) Then
                    cal.chiffre5.Text = chiffre4b
                    cal.chiffre6.Text = chiffre1h
                    cal.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is shown as "/". Its answer box, resultat2 or resultat3, is
            ' disabled so it takes no input.
            If trd1 = 0 Then
                cal.chiffre3.Text = "/"
                cal.chiffre4.Text = "/"
                cal.resultat2.Text = "/"
                cal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cal.chiffre5.Text = "/"
                cal.chiffre6.Text = "/"
                cal.resultat3.Text = "/"
                cal.resultat3.Enabled = False
            End If
            ' With only row 1 in use there is nothing to sum, so the total box is blanked and
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand label gets nombrechiffre as a prefix.
            ' With nombrechiffre 10, m1 shows "10 x". The m labels of rows shown as "/" are left
            ' alone.
            If chiffremultiple = 1 Then
                cal.m1.Text = nombrechiffre & " x"
                cal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cal.m3.Text = nombrechiffre & " x"
                    cal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cal.m5.Text = nombrechiffre & " x"
                    cal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when the first did not snap: put the tile 30 pixels left of a
        ' placed tile whose g code is 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For a placed tile at Top 100, Left 200 the target is Left 170. A
                                ' drop at Top 92, Left 178 is off by -8 and 8, so it snaps to Top
                                ' 100, Left 170.
                                If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left - 30) <= 10 And triangle8_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle8_2.Top = ctrl.Top
                                        triangle8_2.Left = ctrl.Left - 30
                                        triangle8_2.Enabled = False
                                        ' trg2 = 1 gates this attempt's neighbour checks and
                                        ' calculator, and it skips the third attempt.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the snapped tile: a placed tile exactly 30 pixels further left on
            ' the same Top must have d code 1 or 4. Its value fills chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Snapped at Left 170, Top 100, the tile needs its left
                                    ' neighbour at exactly Left 140, Top 100.
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same above-neighbour test as in the first attempt, writing the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as after the first attempt. It also runs when trg2 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    triangle8_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Calculator for the second attempt: row 1 pairs the anchor's chiffre2g with
            ' chiffre1d, row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim cal2 As New calculseul
                cal2.Show()

                If (operation = 1) Then
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' With chiffre2g 5 and chiffre1d 2, subtraction shows 5 - 2.
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour was found.
                If trd2 = 1 Then
                    If (operation = 1) Then
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the tile above was found.
                If trh2 = 1 Then
                    If (operation = 1) Then
                        cal2.chiffre5.Text = chiffre4b
                        cal2.chiffre6.Text = chiffre1h
                        cal2.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4b > chiffre1h Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If
                        cal2.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If
                        cal2.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4b > chiffre1h Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If
                        cal2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked and disabled, the same way as for the
                ' first attempt.
                If trd2 = 0 Then
                    cal2.chiffre3.Text = "/"
                    cal2.chiffre4.Text = "/"
                    cal2.resultat2.Text = "/"
                    cal2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal2.chiffre5.Text = "/"
                    cal2.chiffre6.Text = "/"
                    cal2.resultat3.Text = "/"
                    cal2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal2.total.Text = "/"
                    cal2.total.Enabled = False
                End If
                ' Same multiplier prefixes as the first calculator, but only on the rows in use.
                If chiffremultiple = 1 Then
                    cal2.m1.Text = nombrechiffre & " x"
                    cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal2.m3.Text = nombrechiffre & " x"
                        cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal2.m5.Text = nombrechiffre & " x"
                        cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side placement snapped: put the tile 53 pixels
        ' below a placed tile whose b code is 2 or 4.
        If (trg1 = 0 And trg2 = 0) Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Subtracting 53 compares the tile's Top with the spot just below
                                ' the placed tile. For a placed tile at Top 100, Left 200, any
                                ' drop with Top from 143 to 163 and Left from 190 to 210 snaps to
                                ' Top 153, Left 200.
                                If triangle8_2.Top - ctrl.Top - 53 <= 10 And triangle8_2.Top - ctrl.Top - 53 >= -10 And triangle8_2.Left - ctrl.Left <= 10 And triangle8_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle8_2.Top = ctrl.Top + 53
                                        triangle8_2.Left = ctrl.Left
                                        triangle8_2.Enabled = False
                                        ' trg3 = 1 gates the two side-neighbour checks and the
                                        ' calculator below.
                                        trg3 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check, with d code 1 or 4, storing into chiffre3d. No above check is
            ' made in this attempt, because the anchor itself sits in that spot.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour check: a placed tile exactly 30 pixels right on the same Top needs g
            ' code 3 or 4. Its value goes into chiffre4g and sets trh3, so in this attempt row 3
            ' holds a side neighbour rather than a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle8_2.Left + 30 = ctrl3.Left And triangle8_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap rejection again. Any exit here comes before the calculator and the counter.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left
                                    triangle8_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2b from the tile above with chiffre1h, row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 pairs the right neighbour's
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim cal3 As New calculseul
                cal3.Show()

                If (operation = 1) Then
                    cal3.chiffre1.Text = chiffre2b
                    cal3.chiffre2.Text = chiffre1h
                    cal3.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' With chiffre2b 4 and chiffre1h 1, subtraction shows 4 - 1. With chiffre2b 1,
                    ' the values are equal and the Else branch shows 1 - 1.
                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If (operation = 1) Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 applies the same ordering rules to chiffre4g and chiffre1d.
                If trh3 = 1 Then
                    If (operation = 1) Then
                        cal3.chiffre5.Text = chiffre4g
                        cal3.chiffre6.Text = chiffre1d
                        cal3.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If chiffre4g > chiffre1d Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If
                        cal3.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If
                        cal3.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4g > chiffre1d Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If
                        cal3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked exactly as in the other two calculators.
                If trd3 = 0 Then
                    cal3.chiffre3.Text = "/"
                    cal3.chiffre4.Text = "/"
                    cal3.resultat2.Text = "/"
                    cal3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cal3.chiffre5.Text = "/"
                    cal3.chiffre6.Text = "/"
                    cal3.resultat3.Text = "/"
                    cal3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal3.total.Text = "/"
                    cal3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cal3.m1.Text = nombrechiffre & " x"
                    cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal3.m3.Text = nombrechiffre & " x"
                        cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal3.m5.Text = nombrechiffre & " x"
                        cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No attempt snapped, so the tile goes back to triangle8_1's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_2.Top = triangle8_1.Top
            triangle8_2.Left = triangle8_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Every early
        ' exit above skips this step, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
