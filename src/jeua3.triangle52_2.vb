' Handles the release of the draggable tile triangle52_2 on Panel1. It tries to snap the tile
' beside a tile already placed, checks that the touching sides of any neighbours carry a colour
' code that fits, and then opens a calculseul form with one calculation per matching side. Three
' placements are tried in order: right of a placed tile, left of it, then under it, each with its
' own trg/trd/trh flags, and a later mode runs only if the earlier snap flags stayed 0. Neighbours
' are found by rebuilding "triangleN_M" names and scanning Panel1.Controls, and their side values
' come through the shared couleur and chiffre fields set by couleur_triangle and chiffrage. A
' rejected neighbour sends the tile back to the spot of triangle52_1 and leaves the handler at
' once, so no form opens and compteurtriangle is not raised.
Imports System.Math

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release and returns nothing: every result goes into fields declared
    ''' outside this handler (the tr* flags, chiffre*, couleur, mul, compteurtriangle), so the
    ''' values left by one release are overwritten by the next. Only the right button bypasses the
    ''' placement logic.
    ''' </summary>
    Private Sub triangle52_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_2.MouseUpEvent
        ' The right button swaps this tile for triangle52_3 and brings that one to the front. The
        ' placement checks below do not run for that release.
        If e.button = 2 Then
            triangle52_2.Visible = False
            triangle52_3.Visible = True
            triangle52_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared for the left button only. A release with any button other than 1
        ' or 2 still runs the placement below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags start at 0 on each release, so an earlier placement cannot leave a stale
        ' 1 behind. The digit picks the mode (1 right of a placed tile, 2 left of it, 3 under it).
        ' trgN marks the snap itself and trdN and trhN the second and third matching neighbours;
        ' each flag that is set later fills one row of the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values of this tile's own three sides. Every row of the form pairs one of them
        ' with the value read from the neighbour side it touches: 6 (g) meets a neighbour's d
        ' side, 4 (d) meets a g side, and 2 (h) meets a b side.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1h = 2

        ' Mode 1. The loops rebuild the names triangle1_1, triangle1_3, triangle1_5 up to
        ' triangle61_5, with odd second indices only, so this tile can only snap beside
        ' odd-numbered tiles. Each of the 183 names triggers a full pass over Panel1.Controls to
        ' find the control carrying it.
        For a = 1 To 61
            For b = 1 To 5 Step +2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already fixed on the board. The drop
                        ' must also be higher than one tile height above socle1: with socle1.Top =
                        ' 400 and triangle1_1.Height = 50, only a Top below 350 lets the snap test
                        ' run, so a tile dropped lower is not attached to anything.
                        If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d", naming the d side of that tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to name the
                            ' side under test before the call is made.
                            couleur_triangle()
                            ' Snap window of 10 px each way around the slot 30 px right of the
                            ' placed tile. Example: a placed tile at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5, both in
                            ' range, so the tile is pulled to Left 130, Top 200.
                            If (triangle52_2.Top - ctrl.Top <= 10) And (triangle52_2.Top - ctrl.Top >= -10) And (triangle52_2.Left - (ctrl.Left + 30) <= 10) And (triangle52_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 1 and 4 on the placed tile's d side accept
                                ' this tile. Any other code sends it back and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffred is read on the next line, so chiffre must name the
                                    ' same side that couleur1 did just before.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the slot and disabled, which
                                    ' marks it as placed by the same rule this handler applies to
                                    ' other tiles. The neighbour checks below compare with =
                                    ' rather than a window, so they depend on these exact
                                    ' coordinates.
                                    triangle52_2.Top = ctrl.Top
                                    triangle52_2.Left = ctrl.Left + 30
                                    triangle52_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the tile goes back to where triangle52_1
                                    ' sits, and Exit Sub skips the form and the counter.
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: a placed odd tile exactly 30 px further right on the same row. Its
        ' g side faces this tile's d side, so its value is stored in chiffre3g and later paired
        ' with chiffre1d = 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_2.Left + 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                    ' A g side accepts only codes 3 and 4; any other code cancels
                                    ' the whole placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with a wrong code undoes the snap: the tile
                                        ' returns to triangle52_1's position and is enabled again
                                        ' so it can be dragged. The flags set so far have no
                                        ' effect because the form is never opened.
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Upper neighbour: the odd tile whose Top is exactly 53 px smaller at the same Left. Its b
        ' side meets this tile's h side, giving chiffre4b to pair with chiffre1h = 2.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then

                                    ' Any code from 1 to 4 fits a b side; only a code outside that
                                    ' range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'ce qui manque
        For h = 1 To 61
            ' Overlap check over even-numbered tiles (second index 2, 4 or 6) at exactly the
            ' tile's current position. It runs whether or not the snap succeeded. A disabled tile
            ' already there means the slot is taken, so this tile is sent back. triangle52_2 is
            ' excluded by name because it is itself even-numbered and, once snapped, disabled at
            ' its own spot, which would otherwise always count as an overlap.
            For i = 2 To 6 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                triangle52_2.Enabled = True
                                triangle52_2.Top = triangle52_1.Top
                                triangle52_2.Left = triangle52_1.Left
                                triangle52_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul form is created for each accepted drop, and Show is called before its
        ' labels are filled. Row 1 always pairs the snapped-to d side (chiffre2d) with this tile's
        ' g value 6.
        If trg1 = 1 Then : Dim calculs As New calculseul
            calculs.Show()
            ' operation selects the sign: 1 gives "+", 2 "-", 3 "x", 4 ":". Any other value leaves
            ' row 1 unfilled.
            If operation = 1 Then
                calculs.chiffre1.Text = chiffre2d
                calculs.chiffre2.Text = chiffre1g
                calculs.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first, so chiffre2d = 3 and
                ' chiffre1g = 6 give 6 - 3 and never a negative result. A tie takes the Else
                ' branch, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' mul is 1 or 2 with even odds. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3)
                ' and Int truncates it; Rnd = 0.73 gives 2.46 and mul = 2, which swaps the two
                ' factors. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                If mul = 1 Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first, for example 6 : 3 rather than 3 : 6.
                If chiffre2d > chiffre1g Then
                    calculs.chiffre1.Text = chiffre2d
                    calculs.chiffre2.Text = chiffre1g
                Else
                    calculs.chiffre1.Text = chiffre1g
                    calculs.chiffre2.Text = chiffre2d
                End If
                calculs.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It repeats the row 1
            ' rules with chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre3.Text = chiffre3g
                    calculs.chiffre4.Text = chiffre1d
                    calculs.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs.chiffre3.Text = chiffre3g
                        calculs.chiffre4.Text = chiffre1d
                    Else
                        calculs.chiffre3.Text = chiffre1d
                        calculs.chiffre4.Text = chiffre3g
                    End If
                    calculs.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise needs the upper neighbour and pairs chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs.chiffre5.Text = chiffre4b
                    calculs.chiffre6.Text = chiffre1h
                    calculs.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                    Else
                        calculs.chiffre5.Text = chiffre1h
                        calculs.chiffre6.Text = chiffre4b
                    End If
                    calculs.signe3.Text = ":"
                End If
            End If
            ' A row without a matching neighbour shows "/" in both operands and in its answer box,
            ' and that box is disabled.
            If trd1 = 0 Then
                calculs.chiffre3.Text = "/"
                calculs.chiffre4.Text = "/"
                calculs.resultat2.Text = "/"
                calculs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs.chiffre5.Text = "/"
                calculs.chiffre6.Text = "/"
                calculs.resultat3.Text = "/"
                calculs.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, so a one-row
            ' calculation has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculs.total.Text = "/"
                calculs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets the prefix "<nombrechiffre> x" on
            ' both operands. The m labels of empty rows are left untouched.
            If chiffremultiple = 1 Then
                calculs.m1.Text = "" & nombrechiffre & " " & "x"
                calculs.m2.Text = "" & nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculs.m3.Text = "" & nombrechiffre & " " & "x"
                    calculs.m4.Text = "" & nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculs.m5.Text = "" & nombrechiffre & " " & "x"
                    calculs.m6.Text = "" & nombrechiffre & " " & "x"
                End If
            End If

        End If


        ' Mode 2, tried only when mode 1 found no slot: the same scan looks for a placed tile with
        ' this one sitting 30 px to its left.
        If trg1 = 0 Then

            'si je pose un  beaucoups a gauche
            For a = 1 To 61
                For b = 1 To 5 Step +2  ' pour déterminer  son emplacement
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Window around ctrl.Left - 30. A placed tile at Left 100, Top 200
                                ' and a drop at Left 64, Top 208 give 64 - 70 = -6 and 8, so the
                                ' tile snaps to Left 70, Top 200.
                                If (triangle52_2.Top - ctrl.Top <= 10) And (triangle52_2.Top - ctrl.Top >= -10) And (triangle52_2.Left - (ctrl.Left - 30) <= 10) And (triangle52_2.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Here the placed tile's g side faces this tile's d side, and
                                    ' only codes 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_2.Top = ctrl.Top
                                        triangle52_2.Left = ctrl.Left - 30
                                        triangle52_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed odd tile exactly 30 px further left. Its d side meets
            ' this tile's g side, so chiffre3d is later paired with chiffre1g = 6.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        ' A d side accepts codes 1 and 4, the same rule as in mode
                                        ' 1.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour test matches mode 1's but sets trh2, and it reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step +2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ce qui manque

            For h = 1 To 61
                ' The same overlap check as in mode 1, run here only on the mode 2 branch.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the snapped-to g side (chiffre2g) with this tile's d value 4, row 2
            ' pairs chiffre3d with 6, and row 3 pairs chiffre4b with 2. Signs and operand order
            ' follow the operation rules of mode 1.
            If trg2 = 1 Then : Dim calculs As New calculseul

                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2g
                    calculs.chiffre2.Text = chiffre1d
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs.chiffre1.Text = chiffre2g
                        calculs.chiffre2.Text = chiffre1d
                    Else
                        calculs.chiffre1.Text = chiffre1d
                        calculs.chiffre2.Text = chiffre2g
                    End If
                    calculs.signe1.Text = ":"
                End If

                ' Row 2 needs trd2, so a missing left-hand neighbour leaves it for the "/" filling
                ' below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4b
                        calculs.chiffre6.Text = chiffre1h
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs.chiffre5.Text = chiffre4b
                            calculs.chiffre6.Text = chiffre1h
                        Else
                            calculs.chiffre5.Text = chiffre1h
                            calculs.chiffre6.Text = chiffre4b
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total are filled with "/" and disabled, exactly as in mode 1,
                ' but keyed to the mode 2 flags.
                If trd2 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculs.m1.Text = "" & nombrechiffre & " " & "x"
                    calculs.m2.Text = "" & nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculs.m3.Text = "" & nombrechiffre & " " & "x"
                        calculs.m4.Text = "" & nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculs.m5.Text = "" & nombrechiffre & " " & "x"
                        calculs.m6.Text = "" & nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If

        ' Mode 3 runs only when neither side snap succeeded. It looks for a placed tile directly
        ' above, so this tile ends up 53 px lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step +2  ' pour déterminer  son emplacement
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The window is centred 53 px below the placed tile. With ctrl at
                                ' Left 100, Top 200, a drop at Left 95, Top 260 gives 260 - 200 -
                                ' 53 = 7 and 95 - 100 = -5, so the tile snaps to Top 253, Left
                                ' 100.
                                If (triangle52_2.Top - ctrl.Top - 53 <= 10) And (triangle52_2.Top - ctrl.Top - 53 >= -10) And (triangle52_2.Left - ctrl.Left <= 10) And (triangle52_2.Left - ctrl.Left >= -10) Then

                                    ' The placed tile's b side meets this tile's h side, and any
                                    ' code from 1 to 4 fits.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle52_2.Top = ctrl.Top + 53
                                        triangle52_2.Left = ctrl.Left
                                        triangle52_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbours in this mode sit on the new row. The tile 30 px to the left must show
            ' code 1 or 4 on its d side, and its value is later paired with 6.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The tile 30 px to the right must show code 3 or 4 on its g side. Its value goes to
            ' chiffre4g and is paired with chiffre1d = 4. Mode 3 has no upper-neighbour check,
            ' since the tile above is the one it snapped to.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step +2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_2.Left + 30 = ctrl3.Left And triangle52_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ce qui manque

            For h = 1 To 61
                ' The overlap check again, now against the position just below the placed tile.
                For i = 2 To 6 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2b with 2, row 2 pairs chiffre3d with 6, and row 3 pairs
            ' chiffre4g with 4, using the same sign and ordering rules as before.
            If trg3 = 1 Then : Dim calculs As New calculseul

                calculs.Show()
                If operation = 1 Then
                    calculs.chiffre1.Text = chiffre2b
                    calculs.chiffre2.Text = chiffre1h
                    calculs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                    If mul = 1 Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculs.chiffre1.Text = chiffre2b
                        calculs.chiffre2.Text = chiffre1h
                    Else
                        calculs.chiffre1.Text = chiffre1h
                        calculs.chiffre2.Text = chiffre2b
                    End If
                    calculs.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched (trd3).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre3.Text = chiffre3d
                        calculs.chiffre4.Text = chiffre1g
                        calculs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs.chiffre3.Text = chiffre3d
                            calculs.chiffre4.Text = chiffre1g
                        Else
                            calculs.chiffre3.Text = chiffre1g
                            calculs.chiffre4.Text = chiffre3d
                        End If
                        calculs.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the right-hand neighbour matched (trh3).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs.chiffre5.Text = chiffre4g
                        calculs.chiffre6.Text = chiffre1d
                        calculs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(((2 - 1 + 1) * Rnd()) + 1))
                        If mul = 1 Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculs.chiffre5.Text = chiffre4g
                            calculs.chiffre6.Text = chiffre1d
                        Else
                            calculs.chiffre5.Text = chiffre1d
                            calculs.chiffre6.Text = chiffre4g
                        End If
                        calculs.signe3.Text = ":"
                    End If
                End If
                ' As in the other modes, empty rows become "/" and their answer boxes are
                ' disabled.
                If trd3 = 0 Then
                    calculs.chiffre3.Text = "/"
                    calculs.chiffre4.Text = "/"
                    calculs.resultat2.Text = "/"
                    calculs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs.chiffre5.Text = "/"
                    calculs.chiffre6.Text = "/"
                    calculs.resultat3.Text = "/"
                    calculs.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs.total.Text = "/"
                    calculs.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculs.m1.Text = "" & nombrechiffre & " " & "x"
                    calculs.m2.Text = "" & nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculs.m3.Text = "" & nombrechiffre & " " & "x"
                        calculs.m4.Text = "" & nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculs.m5.Text = "" & nombrechiffre & " " & "x"
                        calculs.m6.Text = "" & nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If

        ' No mode snapped the tile and no rejection exited earlier, so the tile is returned to
        ' triangle52_1's position. It was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_2.Top = triangle52_1.Top
            triangle52_2.Left = triangle52_1.Left
        End If

        ' compteurtriangle counts accepted placements and is shown in compteur. Drops rejected
        ' through Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
