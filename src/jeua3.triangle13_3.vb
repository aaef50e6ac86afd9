' Handles the release of a triangle tile dropped on Panel1. It tries to lock the tile against
' tiles already placed there, and when it locks it opens a calculation form built from the numbers
' on the touching sides. Three snap attempts run in a fixed order: right of an anchor tile, then
' left of one, then on top of one. Each later attempt runs only when the earlier ones did not
' snap. After a snap, the new neighbours are checked for matching side values, and a mismatch
' returns the tile to triangle13_2's position and leaves the handler. State passes through form
' fields: a name is written to couleur1 or chiffre before couleur_triangle or chiffrage is called,
' and couleur, chiffred, chiffreg or chiffreh is read right after.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right button swaps this tile for triangle13_4, and only the left button clears
    ''' _mouseDown. The snapping that follows does not run after a right release.
    ''' </summary>
    Private Sub triangle13_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_3.MouseUpEvent
        If e.button = 2 Then
            triangle13_3.Visible = False
            triangle13_4.Visible = True
            ' BringToFront puts the replacement tile at the top of the panel's z-order, so it is
            ' drawn over a tile it overlaps at the same spot.
            triangle13_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared here, so they keep their values between calls and must be
        ' cleared on every release. trg1, trg2 and trg3 record which snap attempt succeeded. The
        ' trd and trh flags record which neighbour sides matched, and they decide which rows of
        ' the result form are filled or crossed out.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three side numbers are assigned here. In every result row, chiffre1g is
        ' paired with a number read from a neighbour's "d" side, chiffre1d with one from a "g"
        ' side, and chiffre1b with one from an "h" side.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 9

        ' First attempt. Each name triangleA_B is built for A from 1 to 61 and B in 2, 4, 6, so
        ' only even-suffixed tiles can serve as anchors; triangle13_3 ends in 3 and never matches
        ' itself here. The loop does not stop after a snap, so a later anchor within range of the
        ' new position can move the tile again.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' 61 times 3 gives 183 candidate names per pass. A tile whose name does not follow
                ' the triangleA_B pattern is never considered by any search in this handler.
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is matched by a linear scan over every control in Panel1.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles, which is why a tile is
                        ' disabled at the moment it snaps. Anchors whose Top is at or below
                        ' socle1.Top minus triangle1_1.Height are ignored.
                        If (ctrl.Enabled = False) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, "triangle13_2" gives "13_2", so couleur1 becomes
                            ' "coul13_2d"; the length 12 only caps the slice. couleur_triangle
                            ' runs for every disabled anchor, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop point must lie within 10 pixels, on each axis, of the spot
                            ' 30 pixels right of the anchor. Example: an anchor at Left 200, Top
                            ' 100 and this tile at Left 236, Top 95 give 236 - 230 = 6 and 95 -
                            ' 100 = -5. Both are in range, so the tile moves to Left 230, Top 100.
                            If (triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10) And (triangle13_3.Left - (ctrl.Left + 30) <= 10 And triangle13_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's "d" side must report 2 or 4. Every color test in
                                ' this handler accepts 4 alongside the side-specific value: 1 for
                                ' "g", 2 for "d" and 3 for "h".
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same "coul…d" name is passed to chiffrage, so the number
                                    ' is read from the same side whose color was just checked.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read after chiffrage returns and kept in
                                    ' chiffre2d, the neighbour operand of the first result row.
                                    chiffre2d = chiffred
                                    ' The exact target coordinates are written rather than the
                                    ' drop point, so the later neighbour tests can compare
                                    ' positions with plain equality.
                                    triangle13_3.Top = ctrl.Top
                                    triangle13_3.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed by the same rule this
                                    ' handler applies to anchors. The rejection paths after this
                                    ' point set Enabled back to True.
                                    triangle13_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A color mismatch with the anchor returns the tile to
                                    ' triangle13_2's position and leaves before the counter or any
                                    ' form is touched. Enabled is not changed on this path.
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-hand neighbour must sit exactly 30 pixels right at the same Top and show 1 or
        ' 4 on its "g" side. A tile that is off by even one pixel is not checked at all.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' Example: a neighbour named triangle14_2 gives couleur1 "coul14_2g".
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle13_3.Left + 30 = ctrl2.Left) And (triangle13_3.Top = ctrl2.Top) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of the second
                                        ' row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong neighbour color undoes the snap: the tile
                                        ' returns to triangle13_2's position and is re-enabled so
                                        ' it no longer counts as placed, and the handler ends.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a disabled tile exactly 53 pixels lower at the same Left must show 3 or 4 on
        ' its "h" side. Its number goes to chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the vertical step used throughout this handler between a
                                ' tile and the one directly below it.
                                If (triangle13_3.Top + 53 = ctrl3.Top) And (triangle13_3.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard. Odd-suffixed names (1, 3, 5) are scanned for a disabled tile at exactly
        ' this tile's position, skipping this tile by name. Any hit undoes the drop and ends the
        ' handler, even when every color test passed and chiffre2d and the others were already
        ' written. It also runs when no snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle13_3.Top = ctrl4.Top) And (triangle13_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle13_3" Then
                                ' Enabled is set to True both before and after the move; the final
                                ' state is the same with either line alone.
                                triangle13_3.Enabled = True
                                triangle13_3.Top = triangle13_2.Top
                                triangle13_3.Left = triangle13_2.Left
                                triangle13_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The calculation form opens only when the right-side snap happened and no check returned
        ' early. A new calculseul instance is created and shown per successful drop, and its
        ' labels are filled after Show.
        If trg1 = 1 Then
            Dim calculseule As New calculseul
            calculseule.Show()
            ' operation sets the sign for all three rows. Addition keeps the neighbour number
            ' first. Subtraction and division put the larger number first, so 3 against chiffre1g
            ' = 7 shows "7 - 3", and equal numbers take the Else branch. Multiplication picks the
            ' order at random. Any other operation value writes none of these labels.
            If operation = 1 Then
                calculseule.chiffre1.Text = chiffre2d
                calculseule.chiffre2.Text = chiffre1g
                calculseule.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If

                calculseule.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer on every call. Int(2 * Rnd() + 1) yields
                ' only 1 or 2, because Rnd returns at least 0 and less than 1. Example: Rnd = 0.7
                ' gives Int(2.4) = 2, so chiffre1g is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseule.chiffre1.Text = chiffre2d
                    calculseule.chiffre2.Text = chiffre1g
                Else
                    calculseule.chiffre1.Text = chiffre1g
                    calculseule.chiffre2.Text = chiffre2d
                End If
                calculseule.signe1.Text = ":"
            End If


            ' The second row (chiffre3, chiffre4, signe2) is filled only when the right-hand
            ' neighbour matched, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre3.Text = chiffre3g
                    calculseule.chiffre4.Text = chiffre1d
                    calculseule.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own random order, so rows in one form can
                    ' differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseule.chiffre3.Text = chiffre3g
                        calculseule.chiffre4.Text = chiffre1d
                    Else
                        calculseule.chiffre3.Text = chiffre1d
                        calculseule.chiffre4.Text = chiffre3g
                    End If
                    calculseule.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the number from the tile below, chiffre4h, with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseule.chiffre5.Text = chiffre4h
                    calculseule.chiffre6.Text = chiffre1b
                    calculseule.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If
                    calculseule.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If
                    calculseule.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                    Else
                        calculseule.chiffre5.Text = chiffre1b
                        calculseule.chiffre6.Text = chiffre4h
                    End If
                    calculseule.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour is crossed out with "/" and its result box is disabled, so
            ' only rows with two operands accept an answer.
            If trd1 = 0 Then
                calculseule.chiffre3.Text = "/"
                calculseule.chiffre4.Text = "/"
                calculseule.resultat2.Text = "/"
                calculseule.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseule.chiffre5.Text = "/"
                calculseule.chiffre6.Text = "/"
                calculseule.resultat3.Text = "/"
                calculseule.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' row as the only active entry.
            If trd1 = 0 And trh1 = 0 Then
                calculseule.total.Text = "/"
                calculseule.total.Enabled = False
            End If

            ' With chiffremultiple = 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". m1 and m2 are always written because the first row always exists
            ' here; m3 to m6 are written only for rows that matched.
            If chiffremultiple = 1 Then
                calculseule.m1.Text = nombrechiffre & " x"
                calculseule.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseule.m3.Text = nombrechiffre & " x"
                    calculseule.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseule.m5.Text = nombrechiffre & " x"
                    calculseule.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the right-side snap did not happen. The tile is placed
        ' 30 pixels left of an even-suffixed anchor, whose "g" side must show 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and this tile at Left
                                ' 165, Top 108 give 165 - 170 = -5 and 108 - 100 = 8. Both are in
                                ' range, so the tile moves to Left 170, Top 100.
                                If (triangle13_3.Top - ctrl.Top <= 10 And triangle13_3.Top - ctrl.Top >= -10) And (triangle13_3.Left - (ctrl.Left - 30) <= 10 And triangle13_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the neighbour operand of the first row for
                                        ' this attempt and is paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle13_3.Top = ctrl.Top
                                        triangle13_3.Left = ctrl.Left - 30
                                        triangle13_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else

                                        ' As in the first attempt, a mismatch with the anchor
                                        ' restores triangle13_2's position and leaves without
                                        ' touching Enabled.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The other horizontal neighbour sits exactly 30 pixels further left. Its "d" side
            ' must show 2 or 4, and its number, chiffre3d, is paired with chiffre1g in the second
            ' row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle13_3.Left - 30 = ctrl2.Left) And (triangle13_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Because the tile was disabled when it snapped,
                                            ' re-enabling it here keeps a rejected tile from
                                            ' counting as placed.
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile below is checked exactly as in the first attempt, writing chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle13_3.Top + 53 = ctrl3.Top) And (triangle13_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the overlap guard for the left-side snap, with the same early exit.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle13_3.Top = ctrl4.Top) And (triangle13_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-snap form pairs chiffre2g with chiffre1d in the first row, chiffre3d with
            ' chiffre1g in the second, and chiffre4h with chiffre1b in the third.
            If trg2 = 1 Then
                Dim calculseule As New calculseul
                calculseule.Show()
                If operation = 1 Then
                    calculseule.chiffre1.Text = chiffre2g
                    calculseule.chiffre2.Text = chiffre1d
                    calculseule.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If

                    calculseule.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The random order uses the same 1-or-2 draw as in the first attempt.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseule.chiffre1.Text = chiffre2g
                        calculseule.chiffre2.Text = chiffre1d
                    Else
                        calculseule.chiffre1.Text = chiffre1d
                        calculseule.chiffre2.Text = chiffre2g
                    End If
                    calculseule.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre3.Text = chiffre3d
                        calculseule.chiffre4.Text = chiffre1g
                        calculseule.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule.chiffre3.Text = chiffre3d
                            calculseule.chiffre4.Text = chiffre1g
                        Else
                            calculseule.chiffre3.Text = chiffre1g
                            calculseule.chiffre4.Text = chiffre3d
                        End If
                        calculseule.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseule.chiffre5.Text = chiffre4h
                        calculseule.chiffre6.Text = chiffre1b
                        calculseule.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseule.chiffre5.Text = chiffre4h
                            calculseule.chiffre6.Text = chiffre1b
                        Else
                            calculseule.chiffre5.Text = chiffre1b
                            calculseule.chiffre6.Text = chiffre4h
                        End If
                        calculseule.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are crossed out and the total is disabled by the same rules as the
                ' first form.
                If trd2 = 0 Then
                    calculseule.chiffre3.Text = "/"
                    calculseule.chiffre4.Text = "/"
                    calculseule.resultat2.Text = "/"
                    calculseule.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseule.chiffre5.Text = "/"
                    calculseule.chiffre6.Text = "/"
                    calculseule.resultat3.Text = "/"
                    calculseule.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseule.total.Text = "/"
                    calculseule.total.Enabled = False
                End If

                ' The multiplier labels follow trd2 and trh2, so they appear only on rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    calculseule.m1.Text = nombrechiffre & " x"
                    calculseule.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseule.m3.Text = nombrechiffre & " x"
                        calculseule.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseule.m5.Text = nombrechiffre & " x"
                        calculseule.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, tried only when neither horizontal snap happened. The tile goes 53 pixels
        ' above an even-suffixed anchor at the same Left, and the anchor's "h" side must show 3 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 160 and this tile at Left
                                ' 204, Top 110 give 110 - 160 + 53 = 3 and 204 - 200 = 4. Both are
                                ' within 10, so the tile moves to Left 200, Top 107.
                                If (triangle13_3.Top - ctrl.Top + 53 <= 10 And triangle13_3.Top - ctrl.Top + 53 >= -10) And (triangle13_3.Left - ctrl.Left <= 10 And triangle13_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is the neighbour operand of the first row of
                                        ' calculseule2 and is paired with chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle13_3.Top = ctrl.Top - 53
                                        triangle13_3.Left = ctrl.Left
                                        triangle13_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the vertical snap, the tile exactly 30 pixels left is tested on its "d" side
            ' for 2 or 4, writing chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle13_3.Left - 30 = ctrl2.Left) And (triangle13_3.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile exactly 30 pixels right is tested on its "g" side for 1 or 4. A match also
            ' sets trd3, so the second row of calculseule2 is filled when either horizontal
            ' neighbour matched.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle13_3.Left + 30 = ctrl3.Left) And (triangle13_3.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard again, applied to the position reached by the
            ' vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle13_3.Top = ctrl4.Top) And (triangle13_3.Left = ctrl4.Left) And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A separate calculseul instance, calculseule2, serves the vertical snap. Its rows are
            ' laid out and filled like the earlier forms.
            If trg3 = 1 Then
                Dim calculseule2 As New calculseul
                calculseule2.Show()
                If operation = 1 Then
                    calculseule2.chiffre1.Text = chiffre2h
                    calculseule2.chiffre2.Text = chiffre1b
                    calculseule2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseule2.chiffre1.Text = chiffre2h
                        calculseule2.chiffre2.Text = chiffre1b
                    Else
                        calculseule2.chiffre1.Text = chiffre1b
                        calculseule2.chiffre2.Text = chiffre2h
                    End If

                    calculseule2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseule2.chiffre1.Text = chiffre2h
                        calculseule2.chiffre2.Text = chiffre1b
                    Else
                        calculseule2.chiffre1.Text = chiffre1b
                        calculseule2.chiffre2.Text = chiffre2h
                    End If
                    calculseule2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseule2.chiffre1.Text = chiffre2h
                        calculseule2.chiffre2.Text = chiffre1b
                    Else
                        calculseule2.chiffre1.Text = chiffre1b
                        calculseule2.chiffre2.Text = chiffre2h
                    End If
                    calculseule2.signe1.Text = ":"
                End If

                ' The second row of calculseule2 uses chiffre3d against chiffre1g, following the
                ' same sign and ordering rules as the other rows.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseule2.chiffre3.Text = chiffre3d
                        calculseule2.chiffre4.Text = chiffre1g
                        calculseule2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseule2.chiffre3.Text = chiffre3d
                            calculseule2.chiffre4.Text = chiffre1g
                        Else
                            calculseule2.chiffre3.Text = chiffre1g
                            calculseule2.chiffre4.Text = chiffre3d
                        End If
                        calculseule2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule2.chiffre3.Text = chiffre3d
                            calculseule2.chiffre4.Text = chiffre1g
                        Else
                            calculseule2.chiffre3.Text = chiffre1g
                            calculseule2.chiffre4.Text = chiffre3d
                        End If
                        calculseule2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseule2.chiffre3.Text = chiffre3d
                            calculseule2.chiffre4.Text = chiffre1g
                        Else
                            calculseule2.chiffre3.Text = chiffre1g
                            calculseule2.chiffre4.Text = chiffre3d
                        End If
                        calculseule2.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseule2.chiffre5.Text = chiffre4h
                        calculseule2.chiffre6.Text = chiffre1b
                        calculseule2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseule2.chiffre5.Text = chiffre4h
                            calculseule2.chiffre6.Text = chiffre1b
                        Else
                            calculseule2.chiffre5.Text = chiffre1b
                            calculseule2.chiffre6.Text = chiffre4h
                        End If
                        calculseule2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseule2.chiffre5.Text = chiffre4h
                            calculseule2.chiffre6.Text = chiffre1b
                        Else
                            calculseule2.chiffre5.Text = chiffre1b
                            calculseule2.chiffre6.Text = chiffre4h
                        End If
                        calculseule2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseule2.chiffre5.Text = chiffre4h
                            calculseule2.chiffre6.Text = chiffre1b
                        Else
                            calculseule2.chiffre5.Text = chiffre1b
                            calculseule2.chiffre6.Text = chiffre4h
                        End If
                        calculseule2.signe3.Text = ":"
                    End If
                End If

                ' Rows are crossed out and result boxes disabled by the same rules as in the other
                ' two forms.
                If trd3 = 0 Then
                    calculseule2.chiffre3.Text = "/"
                    calculseule2.chiffre4.Text = "/"
                    calculseule2.resultat2.Text = "/"
                    calculseule2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseule2.chiffre5.Text = "/"
                    calculseule2.chiffre6.Text = "/"
                    calculseule2.resultat3.Text = "/"
                    calculseule2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseule2.total.Text = "/"
                    calculseule2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseule2.m1.Text = nombrechiffre & " x"
                    calculseule2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseule2.m3.Text = nombrechiffre & " x"
                        calculseule2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseule2.m5.Text = nombrechiffre & " x"
                        calculseule2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' compteurtriangle grows by one per release that snapped and reached this point, because
        ' every failing check leaves the handler earlier. The label compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the tile goes back to triangle13_2's position; Enabled is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_3.Top = triangle13_2.Top
            triangle13_3.Left = triangle13_2.Left
        End If


    End Sub

End Class
