' Handles the mouse release on the draggable triangle tile triangle44_5 in Panel1, snapping it
' against tiles already placed and opening a calculseul arithmetic form. It tries three placements
' in order: to the right of an anchor tile, to its left, and above it. Each stops at the first
' that succeeds. After a placement it looks for placed neighbours on the other sides. It uses the
' shared helpers couleur_triangle (fed through couleur1, read back through couleur) and chiffrage
' (fed through chiffre, read back through chiffreg, chiffred or chiffreh). Any rejection moves the
' tile back to triangle44_2's position and leaves the handler before a form opens or the counter
' changes.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle44_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_5.MouseUpEvent
        ' The right button swaps this tile for triangle44_6, brought in front of the other
        ' controls. The rest of the handler does not run for this release.
        If e.button = 2 Then
            triangle44_5.Visible = False
            triangle44_6.Visible = True
            triangle44_6.BringToFront()
            Exit Sub
        End If
        ' The left button ends the press tracked by _mouseDown; the placement logic below runs for
        ' every button except the right one, which has already exited.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are reset on every release so a previous drop cannot shape this one.
        ' The number picks the placement attempt (1 right of an anchor, 2 left of it, 3 above it).
        ' The letter marks the anchor found (g), a side neighbour (d) and a neighbour below (h).
        ' The flags decide which rows of the calculseul form are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0



        ' These are fixed operands for this tile's own left, right and bottom edges. chiffre1g is
        ' paired with a neighbour's right-side value, chiffre1d with a neighbour's left-side
        ' value, and chiffre1b with a value taken from below.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 2

        ' Builds every name triangle1_2 through triangle61_6 with even suffixes, 183 names in all.
        ' For each name it walks the whole Panel1.Controls collection to find the control. The
        ' cost grows as 183 times the control count, and it is paid again by each later scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A candidate anchor must be disabled, which is how placed tiles are
                        ' marked here, and must sit above socle1 by at least one tile height. With
                        ' socle1.Top at 500 and a tile height of 50, only tiles with Top below 450
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_4" becomes "coul12_4d". The length of 12 is more than
                            ' any suffix up to "61_6" needs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code then reads couleur, so this call is expected to turn the
                            ' key in couleur1 into a code in couleur.
                            couleur_triangle()

                            ' The drop counts if the tile lies within 10 px, on both axes, of the
                            ' slot 30 px right of the anchor. With the anchor at Left 100 and Top
                            ' 200, a tile at Left 137 and Top 195 gives offsets 7 and -5, so it
                            ' snaps to Left 130 and Top 200.
                            If (triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10) And (triangle44_5.Left - (ctrl.Left + 30) <= 10 And triangle44_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 2 or 4 on the anchor's right side accept a tile here.
                                ' Any other code rejects the drop outright, even though the left
                                ' and above placements have not been tried yet.
                                If couleur = 2 Or couleur = 4 Then


                                    ' chiffrage turns the key in chiffre into a value, and the
                                    ' right-side result chiffred is kept as the first operand of
                                    ' row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping aligns the tile exactly on the anchor's grid, which
                                    ' the exact-equality neighbour checks below rely on. Disabling
                                    ' it marks it as placed, so later drops can use it as an
                                    ' anchor and the overlap scans see it.
                                    triangle44_5.Top = ctrl.Top
                                    triangle44_5.Left = ctrl.Left + 30
                                    triangle44_5.Enabled = False

                                    ' trg1 = 1 both enables the neighbour scans below and blocks
                                    ' the left and above attempts further down.
                                    trg1 = 1
                                Else
                                    ' The tile goes back to triangle44_2's position. Enabled is
                                    ' not touched on this path because the tile has not been
                                    ' disabled yet.
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next

            Next
        Next

        ' This runs only after a snap, so positions can be compared with exact equality instead of
        ' the 10 px tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's left side is read because it faces this tile's
                                ' right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A neighbour sits exactly 30 px to the right on the same row,
                                ' which is the same spacing used for the snap above.
                                If (triangle44_5.Left + 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top) Then
                                    ' Codes 1 or 4 on the neighbour's left side are accepted. Any
                                    ' other code undoes the whole drop even though the anchor was
                                    ' valid.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Unlike the first rejection, this path re-enables the
                                        ' tile, because the snap disabled it and it must be
                                        ' draggable again.
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        triangle44_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' Looks for a placed tile directly below the snapped position, which is read through its
        ' "h" key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The tile below must be exactly 53 px lower with the same Left.
                                ' For a tile snapped at Top 200, that is a tile at Top 253.
                                If (triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left) Then
                                    ' Any code from 1 to 4 is accepted from below. A value outside
                                    ' that range rejects the drop and restores the tile.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        triangle44_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
        End If

        ' This overlap scan covers odd-suffixed names triangle1_1 to triangle61_5, the same family
        ' as this tile. It runs even when no anchor matched, so a tile dropped exactly onto
        ' another placed odd tile is always sent back.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes the tile itself, since after a snap it is
                            ' disabled and would otherwise match its own position.
                            If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                ' Restoring here happens before any form is built, so a snap that
                                ' lands on an occupied slot leaves no trace except the flags,
                                ' which the next release resets.
                                triangle44_5.Enabled = True
                                triangle44_5.Top = triangle44_2.Top
                                triangle44_5.Left = triangle44_2.Left
                                triangle44_5.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If

                Next

            Next
        Next

        '----------------------------------------------------------------------------------------CALCUL 1
        If trg1 = 1 Then
            ' A new calculseul form is created and shown on each successful right-side placement,
            ' and its fields are filled after Show.
            Dim calcul1 As New calculseul()
            calcul1.Show()

            ' operation picks the sign: 1 addition, 2 subtraction, 3 multiplication and 4
            ' division. Any other value leaves row one's operands and sign unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the difference is not negative.
                ' With chiffre2d = 2 and chiffre1g = 3, the row reads 3 - 2; on a tie the else
                ' branch puts chiffre1g first with the same result.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. Either operand order is chosen with equal odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, the same rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row two is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's left-side value chiffre3g with this tile's right-side operand chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the value read from the tile below, chiffre4h, with this tile's
            ' bottom operand chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" and their result box is disabled, so only the
            ' filled rows expect an answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' With only row one filled, the total box is also disabled, since there is nothing to
            ' add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            'MultiplicationCalcul1
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each shown operand label gets a prefix of
                ' nombrechiffre followed by " x". Row one always gets it; rows two and three get
                ' it only when they are in use.
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        '------------------------------------------------------------------------------------------------calcul2
        If trg1 = 0 Then

            ' The left-side attempt runs only when no right-side anchor matched. It repeats the
            ' same scan with the slot mirrored 30 px to the anchor's left and reads the anchor's
            ' "g" key instead.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Mirrored tolerance: with the anchor at Left 100 and Top 200, a
                                ' tile at Left 64 and Top 206 gives offsets -6 and 6, so it snaps
                                ' to Left 70 and Top 200.
                                If (triangle44_5.Top - ctrl.Top <= 10 And triangle44_5.Top - ctrl.Top >= -10) And (triangle44_5.Left - (ctrl.Left - 30) <= 10 And triangle44_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Codes 1 or 4 on the anchor's left side accept the tile,
                                    ' matching the codes accepted for a left side in the first
                                    ' attempt's neighbour check.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-side value becomes row one's first
                                        ' operand in the second form.
                                        chiffre2g = chiffreg

                                        triangle44_5.Top = ctrl.Top
                                        triangle44_5.Left = ctrl.Left - 30
                                        triangle44_5.Enabled = False

                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' After a left snap, the side neighbour is looked for on the far side, 30 px further
            ' left, through its "d" key.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The match is exact: a tile snapped at Left 70 needs a
                                    ' neighbour at Left 40 on the same Top.
                                    If (triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top) Then
                                        ' Codes 2 or 4 on the neighbour's right side are accepted,
                                        ' the same codes the first attempt accepts for a right
                                        ' side.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The check below is the same as in the first attempt, but it sets trh2 and feeds row
            ' three of the second form.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' The tile below must again be exactly 53 px lower with the
                                    ' same Left.
                                    If (triangle44_5.Top + 53 = ctrl3.Top And triangle44_5.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The overlap scan repeats here because this attempt may have moved the tile. It uses
            ' the same exact-position rule and self-exclusion as before.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    triangle44_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next
            Next
            ' The second form is built only when the left-side attempt snapped the tile.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()

                ' Row one pairs the anchor's left-side value chiffre2g with this tile's right
                ' operand chiffre1d, the reverse of the first attempt's pairing.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first, so chiffre2g = 4 against chiffre1d = 6 shows
                    ' 6 - 4.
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

                ' Row two pairs the far-left neighbour's right-side value chiffre3d with this
                ' tile's left operand chiffre1g.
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
                ' Row three uses the same below-neighbour pairing as the first form, gated by
                ' trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' As in the first form, unused rows show "/" and are disabled, and the total is
                ' disabled when only row one is used.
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

                'MultiplicationCalcul2
                If chiffremultiple = 1 Then
                    ' The multiplication prefix follows the same rule as the first form, keyed on
                    ' trd2 and trh2.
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

        '---------------------------------------------------------------------------------------------------------calcul3
        If trg1 = 0 And trg2 = 0 Then

            ' The above-placement attempt runs only when neither side attempt matched. Here the
            ' tile is placed 53 px above an anchor with the same Left, reading the anchor's "h"
            ' key.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 makes the offset relative to the slot above the
                                ' anchor. With the anchor at Top 300, a tile at Top 250 gives 250
                                ' - 300 + 53 = 3, which is within 10 px, and the tile snaps to Top
                                ' 247.
                                If (triangle44_5.Top - ctrl.Top + 53 <= 10 And triangle44_5.Top - ctrl.Top + 53 >= -10) And (triangle44_5.Left - ctrl.Left <= 10 And triangle44_5.Left - ctrl.Left >= -10) Then
                                    ' Any code from 1 to 4 on the anchor's "h" key accepts the
                                    ' tile, the same range used for tiles below in the earlier
                                    ' attempts.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The tile snaps so the anchor sits exactly 53 px below
                                        ' it, and it is disabled to mark it as placed.
                                        triangle44_5.Top = ctrl.Top - 53
                                        triangle44_5.Left = ctrl.Left
                                        triangle44_5.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle44_5.Top = triangle44_2.Top
                                        triangle44_5.Left = triangle44_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
            ' After an above-snap, a placed tile exactly 30 px to the left is checked through its
            ' "d" key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The equality is exact, so a tile snapped at Left 100 needs a
                                    ' neighbour at Left 70 on the same Top.
                                    If (triangle44_5.Left - 30 = ctrl2.Left And triangle44_5.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' A neighbour exactly 30 px to the right is checked next through its "g" key.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Codes 1 or 4 are accepted here, the same left-side rule used
                                    ' in the first attempt.
                                    If (triangle44_5.Left + 30 = ctrl3.Left And triangle44_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            ' Both side checks in this attempt set trd3, so either
                                            ' neighbour turns on row two of the third form.
                                            trd3 = 1
                                        Else
                                            triangle44_5.Top = triangle44_2.Top
                                            triangle44_5.Left = triangle44_2.Left
                                            triangle44_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next

                    Next
                Next
            End If

            ' The overlap scan repeats once more for the above-placement position.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_5.Top = ctrl4.Top And triangle44_5.Left = ctrl4.Left And ctrl4.Name <> "triangle44_5" Then
                                    triangle44_5.Enabled = True
                                    triangle44_5.Top = triangle44_2.Top
                                    triangle44_5.Left = triangle44_2.Left
                                    triangle44_5.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If

                    Next

                Next
            Next

            ' The third form is opened only when the above-placement attempt snapped the tile.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul()
                calcul3.Show()

                ' Row one pairs the anchor's value from its "h" key, chiffre2h, with this tile's
                ' bottom operand chiffre1b.
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger operand goes first, so chiffre2h = 1 against chiffre1b = 2 shows
                    ' 2 - 1.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row two uses chiffre3d against this tile's left operand chiffre1g when trd3 is
                ' set.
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
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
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

                ' Row three is filled only when trh3 is 1. It pairs chiffre4h with chiffre1b in
                ' the same way as the other forms.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total are shown as "/" and disabled, with the same rules as
                ' the first two forms.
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

                'MultiplicationCalcul3
                If chiffremultiple = 1 Then
                    ' The multiplication prefix follows the same per-row rule as the other two
                    ' forms.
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

        'COMPTEUR
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per release that placed the tile, whichever attempt
            ' succeeded. Rejected drops never get here, because they exit earlier.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was close enough in any of the three attempts, the tile simply returns to
        ' triangle44_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_5.Top = triangle44_2.Top
            triangle44_5.Left = triangle44_2.Left
        End If

    End Sub
End Class
