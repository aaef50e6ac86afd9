' Handles the release of the draggable tile triangle8_6 on Panel1. It tries to snap the tile
' beside a placed odd-numbered tile (suffix _1, _3 or _5), checks that the touching sides carry a
' compatible colour code, and on success opens a calculseul window filled with number pairs and an
' operator. Three placements are tried in a fixed order, each only if the one before found
' nothing: to the right of a placed tile, then to its left, then below it. After a snap, the
' tile's other neighbours are checked at exact offsets, and a placed even-numbered tile already in
' the same spot cancels the move. Colour codes come from setting couleur1, calling
' couleur_triangle and reading couleur; numbers come from setting chiffre, calling chiffrage and
' reading chiffred, chiffreg or chiffreb. A colour mismatch or an occupied spot sends the tile
' back to triangle8_1's position and leaves early, so only a clean placement raises
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle8_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_6.MouseUpEvent
        ' A right click swaps this tile for triangle8_1 and brings that one to the front. The drop
        ' logic below does not run after a right release.
        If e.button = 2 Then
            triangle8_6.Visible = False
            triangle8_1.Visible = True
            triangle8_1.BringToFront()
            Exit Sub
        End If

        ' A middle or other non-left release leaves _mouseDown as it was but still runs the
        ' placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each release starts with all nine flags cleared. The later branches then react only to
        ' matches found in this release: the suffix 1, 2 or 3 marks the placement attempt, and g,
        ' d and h mark which neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers that belong to this tile's own g, d and h sides. Every pair shown
        ' later combines one of them with a number read from a neighbour. For example, when the
        ' tile snaps to the right of a placed tile, chiffre2d from that tile is paired with
        ' chiffre1g.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 2

        ' First attempt: the tile was dropped to the right of a placed tile. The name pattern
        ' gives 61 x 3 = 183 candidate names. Each name costs a full pass over Panel1.Controls,
        ' and only a control whose Name equals it is examined.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because every snap in this handler
                        ' disables the tile it moves. The Top test only accepts drops that are at
                        ' least one tile height above socle1, so a tile resting at the base level
                        ' is never snapped from here.
                        If Not (ctrl.Enabled) And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle" and keeps
                            ' the index part. For example, "triangle12_3" gives "12_3", so
                            ' couleur1 becomes "coul12_3d". The length of 12 is enough for the
                            ' longest name, "triangle61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read right
                            ' after it. Every colour test in this handler uses the same three-step
                            ' order.
                            couleur_triangle()
                            ' The drop must land within 10 pixels of a spot exactly 30 pixels
                            ' right of the placed tile and at the same Top. For example, ctrl.Left
                            ' = 200 and triangle8_6.Left = 236 gives 236 - 200 - 30 = 6, which is
                            ' inside the window, so the tile snaps to Left 230.
                            If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - ctrl.Left - 30 <= 10 And triangle8_6.Left - ctrl.Left - 30 >= -10 Then
                                ' The placed tile's d side must have code 2 or 4. Code 4 is the
                                ' only value accepted by every side test in this handler.
                                If couleur = 2 Or couleur = 4 Then


                                    ' Same pattern as the colour lookup: chiffre names the side,
                                    ' chiffrage runs on it, and chiffred is copied into chiffre2d
                                    ' before any later lookup can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snap to the exact offset so that the later neighbour tests,
                                    ' which use strict equality, line up. Disabling the tile marks
                                    ' it as placed for those scans.
                                    triangle8_6.Top = ctrl.Top
                                    triangle8_6.Left = ctrl.Left + 30
                                    triangle8_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A near tile with the wrong colour sends the tile back to
                                    ' triangle8_1's position and ends the handler. No window opens
                                    ' and the counter is unchanged. The tile was not disabled on
                                    ' this path, so Enabled is left alone.
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' After a right-hand snap, look for a placed tile exactly 30 pixels further right on the
        ' same row. Its g side then touches this tile, and its number is later paired with
        ' chiffre1d.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not (ctrl2.Enabled) Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality works only because the snap above moved triangle8_6 to
                                ' an exact multiple of the offsets. A neighbour off by even one
                                ' pixel is ignored rather than rejected.
                                If triangle8_6.Left + 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' This rejection follows a snap, so Enabled is set back to
                                        ' True to undo the disable and let the tile be dragged
                                        ' again.
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Next, look for a placed tile directly above. Its b side must match, and its number is
        ' later paired with chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If Not (ctrl3.Enabled) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Rows are 53 pixels apart. For example, a tile at Top 300 has its
                                ' upper neighbour at Top 247 with the same Left.
                                If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        triangle8_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Occupancy check on the even-numbered tiles (_2, _4, _6). If a placed one already sits at
        ' exactly this position, the move is cancelled. This runs even when no snap happened, but
        ' then the tile was not moved and usually matches nothing.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not (ctrl4.Enabled) Then
                            ' triangle8_6 is itself even-numbered and is disabled after a snap, so
                            ' without the name exclusion it would always find itself and cancel
                            ' every placement.
                            If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_6") Then
                                triangle8_6.Enabled = True
                                triangle8_6.Top = triangle8_1.Top
                                triangle8_6.Left = triangle8_1.Left
                                triangle8_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when the first attempt snapped and no check above exited. It opens a new
        ' calculseul window, and the first row always gets a value because trg1 = 1.
        If trg1 = 1 Then

            Dim Form9 As New calculseul
            Form9.Show()
            ' operation selects the row layout: 1 shows a plus sign in the given order, 2 and 4
            ' put the larger number first, 3 puts the two numbers in random order. Any other value
            ' leaves the row unfilled.
            If operation = 1 Then
                Form9.chiffre1.Text = chiffre2d
                Form9.chiffre2.Text = chiffre1g
                Form9.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger number first keeps subtraction and division from starting
                ' with the smaller operand. For example, chiffre2d = 3 and chiffre1g = 1 shows 3 -
                ' 1, while chiffre2d = 0 shows 1 - 0.
                If chiffre2d > chiffre1g Then
                    Form9.chiffre1.Text = chiffre2d
                    Form9.chiffre2.Text = chiffre1g
                Else
                    Form9.chiffre1.Text = chiffre1g
                    Form9.chiffre2.Text = chiffre2d
                End If
                Form9.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so mul is 1 or 2 with equal odds. For example,
                ' Rnd = 0.7 gives Int(2.4) = 2, which puts the tile's own number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Form9.chiffre1.Text = chiffre2d
                    Form9.chiffre2.Text = chiffre1g
                Else
                    Form9.chiffre1.Text = chiffre1g
                    Form9.chiffre2.Text = chiffre2d
                End If
                Form9.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Form9.chiffre1.Text = chiffre2d
                    Form9.chiffre2.Text = chiffre1g
                Else
                    Form9.chiffre1.Text = chiffre1g
                    Form9.chiffre2.Text = chiffre2d
                End If
                Form9.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this tile's chiffre1d using the same operator rules as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    Form9.chiffre3.Text = chiffre3g
                    Form9.chiffre4.Text = chiffre1d
                    Form9.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Form9.chiffre3.Text = chiffre3g
                        Form9.chiffre4.Text = chiffre1d
                    Else
                        Form9.chiffre3.Text = chiffre1d
                        Form9.chiffre4.Text = chiffre3g
                    End If
                    Form9.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form9.chiffre3.Text = chiffre3g
                        Form9.chiffre4.Text = chiffre1d
                    Else
                        Form9.chiffre3.Text = chiffre1d
                        Form9.chiffre4.Text = chiffre3g
                    End If
                    Form9.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form9.chiffre3.Text = chiffre3g
                        Form9.chiffre4.Text = chiffre1d
                    Else
                        Form9.chiffre3.Text = chiffre1d
                        Form9.chiffre4.Text = chiffre3g
                    End If
                    Form9.signe2.Text = ":"
                End If

            End If

            ' The third row is filled only when the upper neighbour matched. It pairs chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    Form9.chiffre5.Text = chiffre4b
                    Form9.chiffre6.Text = chiffre1h
                    Form9.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Form9.chiffre5.Text = chiffre4b
                        Form9.chiffre6.Text = chiffre1h
                    Else
                        Form9.chiffre5.Text = chiffre1h
                        Form9.chiffre6.Text = chiffre4b
                    End If
                    Form9.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form9.chiffre5.Text = chiffre4b
                        Form9.chiffre6.Text = chiffre1h
                    Else
                        Form9.chiffre5.Text = chiffre1h
                        Form9.chiffre6.Text = chiffre4b
                    End If
                    Form9.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        Form9.chiffre5.Text = chiffre4b
                        Form9.chiffre6.Text = chiffre1h
                    Else

                        Form9.chiffre5.Text = chiffre1h
                        Form9.chiffre6.Text = chiffre4b

                    End If
                    Form9.signe3.Text = ":"
                End If

            End If

            ' Rows without a matching neighbour show "/" in both numbers and in their result
            ' field, and that result field is disabled so it cannot be answered.
            If trd1 = 0 Then
                Form9.chiffre3.Text = "/"
                Form9.chiffre4.Text = "/"
                Form9.resultat2.Text = "/"
                Form9.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Form9.chiffre5.Text = "/"
                Form9.chiffre6.Text = "/"
                Form9.resultat3.Text = "/"
                Form9.resultat3.Enabled = False
            End If

            ' With only the first row in use, the total field is blanked and disabled as well.
            ' With at least one extra row it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                Form9.total.Text = "/"
                Form9.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row's two numbers get nombrechiffre followed by
            ' " x" in the m fields. Rows marked "/" above keep whatever those fields held.
            If chiffremultiple = 1 Then
                Form9.m1.Text = nombrechiffre & " " & "x"
                Form9.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    Form9.m3.Text = nombrechiffre & " " & "x"
                    Form9.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    Form9.m5.Text = nombrechiffre & " " & "x"
                    Form9.m6.Text = nombrechiffre & " " & "x"
                End If
            End If


        End If

        ' Second attempt, reached only if no right-hand snap happened: the tile was dropped to the
        ' left of a placed tile. At most one of the three attempts can open a window per release.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the placed tile. For example,
                                ' ctrl.Left = 200 and triangle8_6.Left = 165 gives 165 - 200 + 30
                                ' = -5, which is inside the window, so the tile snaps to Left 170.
                                ' Here the placed tile's g side must carry code 1 or 4.
                                If triangle8_6.Top - ctrl.Top <= 10 And triangle8_6.Top - ctrl.Top >= -10 And triangle8_6.Left - ctrl.Left + 30 <= 10 And triangle8_6.Left - ctrl.Left + 30 >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle8_6.Top = ctrl.Top
                                        triangle8_6.Left = ctrl.Left - 30
                                        triangle8_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-hand snap. The handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-hand snap, look for a placed tile exactly 30 pixels further left. Its d
            ' side is tested and its number becomes chiffre3d, later paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Upper neighbour check for the left-hand snap, identical to the first attempt's. It
            ' writes the same chiffre4b, which is safe because only one attempt runs per release.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_6.Top - 53 = ctrl3.Top And triangle8_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' Same occupancy cancel as in the first attempt, applied to the left-hand position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_6") Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Same layout as the first window, with different pairs: chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim Form10 As New calculseul
                Form10.Show()

                If operation = 1 Then
                    Form10.chiffre1.Text = chiffre2g
                    Form10.chiffre2.Text = chiffre1d
                    Form10.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        Form10.chiffre1.Text = chiffre2g
                        Form10.chiffre2.Text = chiffre1d
                    Else
                        Form10.chiffre1.Text = chiffre1d
                        Form10.chiffre2.Text = chiffre2g
                    End If
                    Form10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form10.chiffre1.Text = chiffre2g
                        Form10.chiffre2.Text = chiffre1d
                    Else
                        Form10.chiffre1.Text = chiffre1d
                        Form10.chiffre2.Text = chiffre2g
                    End If
                    Form10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Form10.chiffre1.Text = chiffre2g
                        Form10.chiffre2.Text = chiffre1d
                    Else
                        Form10.chiffre1.Text = chiffre1d
                        Form10.chiffre2.Text = chiffre2g
                    End If
                    Form10.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        Form10.chiffre3.Text = chiffre3d
                        Form10.chiffre4.Text = chiffre1g
                        Form10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form10.chiffre3.Text = chiffre3d
                            Form10.chiffre4.Text = chiffre1g
                        Else
                            Form10.chiffre3.Text = chiffre1g
                            Form10.chiffre4.Text = chiffre3d
                        End If
                        Form10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form10.chiffre3.Text = chiffre3d
                            Form10.chiffre4.Text = chiffre1g
                        Else
                            Form10.chiffre3.Text = chiffre1g
                            Form10.chiffre4.Text = chiffre3d
                        End If
                        Form10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form10.chiffre3.Text = chiffre3d
                            Form10.chiffre4.Text = chiffre1g
                        Else
                            Form10.chiffre3.Text = chiffre1g
                            Form10.chiffre4.Text = chiffre3d
                        End If
                        Form10.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        Form10.chiffre5.Text = chiffre4b
                        Form10.chiffre6.Text = chiffre1h
                        Form10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Form10.chiffre5.Text = chiffre4b
                            Form10.chiffre6.Text = chiffre1h
                        Else
                            Form10.chiffre5.Text = chiffre1h
                            Form10.chiffre6.Text = chiffre4b
                        End If
                        Form10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form10.chiffre5.Text = chiffre4b
                            Form10.chiffre6.Text = chiffre1h
                        Else
                            Form10.chiffre5.Text = chiffre1h
                            Form10.chiffre6.Text = chiffre4b
                        End If
                        Form10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Form10.chiffre5.Text = chiffre4b
                            Form10.chiffre6.Text = chiffre1h
                        Else
                            Form10.chiffre5.Text = chiffre1h
                            Form10.chiffre6.Text = chiffre4b
                        End If
                        Form10.signe3.Text = ":"
                    End If

                End If

                If trd2 = 0 Then
                    Form10.chiffre3.Text = "/"
                    Form10.chiffre4.Text = "/"
                    Form10.resultat2.Text = "/"
                    Form10.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Form10.chiffre5.Text = "/"
                    Form10.chiffre6.Text = "/"
                    Form10.resultat3.Text = "/"
                    Form10.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Form10.total.Text = "/"
                    Form10.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Form10.m1.Text = nombrechiffre & " " & "x"
                    Form10.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        Form10.m3.Text = nombrechiffre & " " & "x"
                        Form10.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        Form10.m5.Text = nombrechiffre & " " & "x"
                        Form10.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If
        ' Third attempt, reached only if neither side snap happened: the tile was dropped below a
        ' placed tile, on the next row.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And triangle8_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the placed tile with the same
                                ' Left, within 10 pixels each way. For example, ctrl.Top = 247 and
                                ' triangle8_6.Top = 305 gives 305 - 247 - 53 = 5, which is
                                ' accepted, and the tile snaps to Top 300.
                                If triangle8_6.Top - ctrl.Top - 53 <= 10 And triangle8_6.Top - ctrl.Top - 53 >= -10 And triangle8_6.Left - ctrl.Left <= 10 And triangle8_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle8_6.Top = ctrl.Top + 53
                                        triangle8_6.Left = ctrl.Left
                                        triangle8_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_6.Top = triangle8_1.Top
                                        triangle8_6.Left = triangle8_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' On the new row, look for a placed tile 30 pixels to the left whose d side matches.
            ' Its number becomes chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_6.Left - 30 = ctrl2.Left And triangle8_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then look for a placed tile 30 pixels to the right whose g side matches; its number
            ' becomes chiffre4g. No tile above is checked in this attempt, since the tile it
            ' snapped under is already the first pair.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_6.Left + 30 = ctrl3.Left And triangle8_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle8_6.Top = triangle8_1.Top
                                            triangle8_6.Left = triangle8_1.Left
                                            triangle8_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same occupancy cancel as in the other attempts, applied to the position below.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If triangle8_6.Top = ctrl4.Top And triangle8_6.Left = ctrl4.Left And Not (ctrl4.Name = "triangle8_6") Then
                                    triangle8_6.Enabled = True
                                    triangle8_6.Top = triangle8_1.Top
                                    triangle8_6.Left = triangle8_1.Left
                                    triangle8_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Pairs for the below placement: chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim Form11 As New calculseul
                Form11.Show()

                If operation = 1 Then
                    Form11.chiffre1.Text = chiffre2b
                    Form11.chiffre2.Text = chiffre1h
                    Form11.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Form11.chiffre1.Text = chiffre2b
                        Form11.chiffre2.Text = chiffre1h
                    Else
                        Form11.chiffre1.Text = chiffre1h
                        Form11.chiffre2.Text = chiffre2b
                    End If
                    Form11.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form11.chiffre1.Text = chiffre2b
                        Form11.chiffre2.Text = chiffre1h
                    Else
                        Form11.chiffre1.Text = chiffre1h
                        Form11.chiffre2.Text = chiffre2b
                    End If
                    Form11.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Form11.chiffre1.Text = chiffre2b
                        Form11.chiffre2.Text = chiffre1h
                    Else
                        Form11.chiffre1.Text = chiffre1h
                        Form11.chiffre2.Text = chiffre2b
                    End If
                    Form11.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        Form11.chiffre3.Text = chiffre3d
                        Form11.chiffre4.Text = chiffre1g
                        Form11.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form11.chiffre3.Text = chiffre3d
                            Form11.chiffre4.Text = chiffre1g
                        Else
                            Form11.chiffre3.Text = chiffre1g
                            Form11.chiffre4.Text = chiffre3d
                        End If
                        Form11.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form11.chiffre3.Text = chiffre3d
                            Form11.chiffre4.Text = chiffre1g
                        Else
                            Form11.chiffre3.Text = chiffre1g
                            Form11.chiffre4.Text = chiffre3d
                        End If
                        Form11.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form11.chiffre3.Text = chiffre3d
                            Form11.chiffre4.Text = chiffre1g
                        Else
                            Form11.chiffre3.Text = chiffre1g
                            Form11.chiffre4.Text = chiffre3d
                        End If
                        Form11.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        Form11.chiffre5.Text = chiffre4g
                        Form11.chiffre6.Text = chiffre1d
                        Form11.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Form11.chiffre5.Text = chiffre4g
                            Form11.chiffre6.Text = chiffre1d
                        Else
                            Form11.chiffre5.Text = chiffre1d
                            Form11.chiffre6.Text = chiffre4g
                        End If
                        Form11.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form11.chiffre5.Text = chiffre4g
                            Form11.chiffre6.Text = chiffre1d
                        Else
                            Form11.chiffre5.Text = chiffre1d
                            Form11.chiffre6.Text = chiffre4g
                        End If
                        Form11.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Form11.chiffre5.Text = chiffre4g
                            Form11.chiffre6.Text = chiffre1d
                        Else
                            Form11.chiffre5.Text = chiffre1d
                            Form11.chiffre6.Text = chiffre4g
                        End If
                        Form11.signe3.Text = ":"
                    End If

                End If

                If trd3 = 0 Then
                    Form11.chiffre3.Text = "/"
                    Form11.chiffre4.Text = "/"
                    Form11.resultat2.Text = "/"
                    Form11.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Form11.chiffre5.Text = "/"
                    Form11.chiffre6.Text = "/"
                    Form11.resultat3.Text = "/"
                    Form11.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Form11.total.Text = "/"
                    Form11.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    Form11.m1.Text = nombrechiffre & " " & "x"
                    Form11.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        Form11.m3.Text = nombrechiffre & " " & "x"
                        Form11.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        Form11.m5.Text = nombrechiffre & " " & "x"
                        Form11.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If


            End If

        End If

        ' No attempt snapped, so the tile goes back to triangle8_1's position. Enabled is left
        ' untouched because nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle8_6.Top = triangle8_1.Top
            triangle8_6.Left = triangle8_1.Left

        End If

        ' Only a placement that survived every check reaches this point with a flag set, because
        ' each rejection exits earlier. A successful release therefore counts exactly once and is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
