' Handles the mouse release on the draggable tile triangle53_1 in Panel1. A right-button release
' swaps the tile for its twin triangle53_2. Any other release tries to snap the tile next to an
' already placed tile, in a fixed order: first to the right of an even-numbered anchor tile, then
' to its left, then above it. Each later attempt runs only if the earlier ones did not snap. After
' a snap, the handler looks up the touching neighbours and refuses the drop if a couleur test
' fails or an odd-numbered tile already fills the slot; otherwise it opens a calculseul form that
' pairs each touching edge's number with this tile's own number under the current operation. All
' of this runs through form-level fields (the trg/trd/trh flags, the chiffre values read after
' chiffrage(), couleur read after couleur_triangle(), and compteurtriangle), and apart from the
' right-button case, every refused or unsnapped release puts the tile back at triangle53_2's
' position.
Imports AxTransPicture
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Nothing is returned: the outcome is left in form-level fields and in triangle53_1's position
    ''' and Enabled state. Every Exit Sub path below first moves the tile back to triangle53_2's
    ''' coordinates, so no refused drop leaves it half placed.
    ''' </summary>
    Private Sub triangle53_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle53_1.MouseUpEvent
        ' Button code 2 is the right button. It hides this tile and shows triangle53_2 in front, and
        ' the placement logic below does not run on triangle53_1.
        If e.button = 2 Then
            Me.triangle53_1.Visible = False
            Me.triangle53_2.Visible = True
            Me.triangle53_2.BringToFront()
            Exit Sub
        End If
        ' Button code 1 ends the drag state kept in _mouseDown. Any other button that is not 2
        ' skips this line but still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release so values from an earlier drop do not carry
        ' into the checks below. trg1, trg2 and trg3 mark which of the three snap attempts
        ' succeeded, and the trd and trh flags of the same number mark neighbours matched during
        ' that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers: chiffre1g is paired with a neighbour on its
        ' left, chiffre1d with a neighbour on its right, and chiffre1b with a neighbour below it
        ' or, in the third attempt, with the anchor it sits on.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 4

        ' First attempt. The loops build every name triangleA_B with A from 1 to 61 and B in 2, 4,
        ' 6, which is 183 names, each compared with every control in Panel1. Only even-numbered
        ' tiles are tried as anchors, so triangle53_1 can never be its own anchor. The odd values
        ' of B are used only by the occupancy check further down.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' A name with no matching control in Panel1 simply yields no match, and the loop
                ' moves on to the next name.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles can anchor, and only those whose Top is above
                        ' socle1.Top minus one tile height. For example, with socle1.Top = 600 and
                        ' triangle1_1.Height = 50, an anchor must have Top under 550.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight characters of "triangle" and
                            ' keeps the rest, so triangle12_4 gives couleur1 = "coul12_4d". The
                            ' trailing letter changes with the side being matched: d here, g and h
                            ' in the other scans. couleur_triangle() runs before the distance
                            ' test, so it is called for every placed anchor, not just the one near
                            ' the tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: the tile's Top must be within 10 pixels of the anchor's
                            ' Top, and its Left within 10 pixels of the anchor's Left + 30, which
                            ' is the slot just right of the anchor. Example: an anchor at Left
                            ' 100, Top 200 and a tile released at Left 137, Top 195 gives 137 -
                            ' 130 = 7 and 195 - 200 = -5. Both are inside ±10, so the tile snaps
                            ' to Left 130, Top 200.
                            If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And triangle53_1.Left - (ctrl.Left + 30) <= 10 And triangle53_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 accepts the anchor. Any other value
                                ' sends the tile back to triangle53_2's place and ends the handler
                                ' at once, without trying the left or above attempts.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the key passed to chiffrage(). The anchor's
                                    ' number is then read from chiffred and kept in chiffre2d for
                                    ' the first row of the calculation form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is set to the exact slot coordinates and disabled
                                    ' to mark it as placed. The neighbour and occupancy scans
                                    ' below compare exact coordinates, so they rely on this
                                    ' alignment. The loops keep running after a match, so every
                                    ' remaining anchor is still visited.
                                    triangle53_1.Top = ctrl.Top
                                    triangle53_1.Left = ctrl.Left + 30
                                    triangle53_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-hand neighbour, checked only after a snap: a placed even-numbered tile exactly 30
        ' pixels to the right on the same Top. Unlike the anchor scan, there is no 10-pixel
        ' tolerance and no socle1 height filter here.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g-suffixed key is used, and only couleur 3 or 4
                                ' is accepted. Any other value undoes the snap by moving the tile
                                ' back and re-enabling it, then exits before the counter or the
                                ' form are touched.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_1.Left + 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Kept for the second row of the form, where it is paired
                                        ' with this tile's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'chiffre de droite bas
        If trg1 = 1 Then
            ' Lower neighbour: a placed even-numbered tile at the same Left and exactly 53 pixels
            ' lower. Its h-suffixed key is used, and only couleur 1 or 4 is accepted; any other
            ' value undoes the snap the same way as above.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' Kept for the third row of the form, where it is paired
                                        ' with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' points disponibles
        For h = 1 To 61
            ' Occupancy check over odd-numbered tiles (B = 1, 3, 5). If a placed one already sits
            ' at exactly the tile's coordinates, the drop is refused and the tile returns to
            ' triangle53_2's place. The name test excludes triangle53_1, which may itself be
            ' disabled at that spot after snapping. This check runs even when nothing snapped.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The coordinates must be equal, not just near. Because a snapped tile
                            ' has been moved to exact slot values, an odd tile already placed in
                            ' that slot matches exactly.
                            If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                triangle53_1.Enabled = True
                                triangle53_1.Top = triangle53_2.Top
                                triangle53_1.Left = triangle53_2.Left
                                triangle53_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful first attempt opens a new calculseul form each time, and it is shown before
        ' its fields are filled. Row one always holds the anchor's chiffre2d and this tile's
        ' chiffre1g. The sign and the order depend on operation: 1 is +, 2 is -, 3 is x and 4 is
        ' :.
        If trg1 = 1 Then
            Dim calculsolo As New calculseul
            calculsolo.Show()
            If operation = 1 Then
                ' Addition keeps a fixed order: the anchor's number first, then this tile's
                ' chiffre1g.
                calculsolo.chiffre1.Text = chiffre2d
                calculsolo.chiffre2.Text = chiffre1g
                calculsolo.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - the larger value goes first. For example, chiffre2d = 3 and chiffre1g = 1
                ' gives 3 - 1. Equal values take the Else branch, which shows the same two
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calculsolo.chiffre1.Text = chiffre2d
                    calculsolo.chiffre2.Text = chiffre1g
                Else
                    calculsolo.chiffre1.Text = chiffre1g
                    calculsolo.chiffre2.Text = chiffre2d
                End If
                calculsolo.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize() reseeds from the system timer before each draw.
                Randomize()
                ' Rnd() is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds. For
                ' example, Rnd 0.3 gives Int(1.6) = 1 and Rnd 0.7 gives Int(2.4) = 2. The result
                ' only decides which factor is shown first.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculsolo.chiffre1.Text = chiffre2d
                    calculsolo.chiffre2.Text = chiffre1g

                Else
                    calculsolo.chiffre1.Text = chiffre1g
                    calculsolo.chiffre2.Text = chiffre2d
                End If
                calculsolo.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculsolo.chiffre1.Text = chiffre2d
                    calculsolo.chiffre2.Text = chiffre1g
                Else
                    calculsolo.chiffre1.Text = chiffre1g
                    calculsolo.chiffre2.Text = chiffre2d
                End If
                calculsolo.signe1.Text = ":"
            End If
        
        ' Row two is filled only when the right-hand neighbour matched, using the same
        ' per-operation rules with chiffre3g and this tile's chiffre1d.
        If trd1 = 1 Then
            If operation = 1 Then
                calculsolo.chiffre3.Text = chiffre3g
                calculsolo.chiffre4.Text = chiffre1d
                calculsolo.signe2.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre3g = 4 and chiffre1d = 1 display as 4 - 1.
                If chiffre3g > chiffre1d Then
                    calculsolo.chiffre3.Text = chiffre3g
                    calculsolo.chiffre4.Text = chiffre1d
                Else
                    calculsolo.chiffre3.Text = chiffre1d
                    calculsolo.chiffre4.Text = chiffre3g
                End If
                calculsolo.signe2.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' This is a separate 1-or-2 draw from row one's, so each row's factor order can
                ' differ.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                        calculsolo.chiffre3.Text = chiffre3g
                        calculsolo.chiffre4.Text = chiffre1d

                    Else
                        calculsolo.chiffre3.Text = chiffre1d
                        calculsolo.chiffre4.Text = chiffre3g
                    End If
                calculsolo.signe2.Text = "x"
            ElseIf operation = 4 Then
                If chiffre3g > chiffre1d Then
                    calculsolo.chiffre3.Text = chiffre3g
                    calculsolo.chiffre4.Text = chiffre1d
                Else
                    calculsolo.chiffre3.Text = chiffre1d
                    calculsolo.chiffre4.Text = chiffre3g
                End If
                calculsolo.signe2.Text = ":"
            End If
        End If
        ' Row three likewise pairs the lower neighbour's chiffre4h with chiffre1b.
        If trh1 = 1 Then
            If operation = 1 Then
                calculsolo.chiffre5.Text = chiffre4h
                calculsolo.chiffre6.Text = chiffre1b
                calculsolo.signe3.Text = "+"
            ElseIf operation = 2 Then
                ' chiffre1b is 4 here, so a lower neighbour showing 2 gives 4 - 2 under operation
                ' 2.
                If chiffre4h > chiffre1b Then
                    calculsolo.chiffre5.Text = chiffre4h
                    calculsolo.chiffre6.Text = chiffre1b
                Else
                    calculsolo.chiffre5.Text = chiffre1b
                    calculsolo.chiffre6.Text = chiffre4h
                End If
                calculsolo.signe3.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculsolo.chiffre5.Text = chiffre4h
                        calculsolo.chiffre6.Text = chiffre1b

                    Else
                        calculsolo.chiffre5.Text = chiffre1b
                        calculsolo.chiffre6.Text = chiffre4h
                    End If
                calculsolo.signe3.Text = "x"
            ElseIf operation = 4 Then
                If chiffre4h > chiffre1b Then
                    calculsolo.chiffre5.Text = chiffre4h
                    calculsolo.chiffre6.Text = chiffre1b
                Else
                    calculsolo.chiffre5.Text = chiffre1b
                    calculsolo.chiffre6.Text = chiffre4h
                End If
                calculsolo.signe3.Text = ":"
            End If
        End If

        ' A missing neighbour row is shown as "/" and its answer box is disabled, so only matched
        ' rows take input. The total box is disabled only when both extra rows are missing.
        If trd1 = 0 Then
            calculsolo.chiffre3.Text = "/"
            calculsolo.chiffre4.Text = "/"
            calculsolo.resultat2.Text = "/"
            calculsolo.resultat2.Enabled = False
        End If
        If trh1 = 0 Then
            calculsolo.chiffre5.Text = "/"
            calculsolo.chiffre6.Text = "/"
            calculsolo.resultat3.Text = "/"
            calculsolo.resultat3.Enabled = False
        End If
        If trd1 = 0 And trh1 = 0 Then
            calculsolo.total.Text = "/"
            calculsolo.total.Enabled = False
        End If

        ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in both of its m
        ' labels. Rows two and three are skipped when their neighbour flag is 0.
        If chiffremultiple = 1 Then
                calculsolo.m1.Text = nombrechiffre & " x"
                calculsolo.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsolo.m3.Text = nombrechiffre & " x"
                    calculsolo.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsolo.m5.Text = nombrechiffre & " x"
                    calculsolo.m6.Text = nombrechiffre & " x"
                End If
        End If

        End If

        ' Second attempt, tried only if the first did not snap: the tile snaps to the slot 30
        ' pixels left of an anchor, again within ±10 pixels. Example: an anchor at Left 100, Top
        ' 200 and a tile at Left 65, Top 208 gives 65 - 70 = -5 and 208 - 200 = 8, so the tile
        ' snaps to Left 70, Top 200. The anchor's g-suffixed key is used, and only couleur 3 or 4
        ' is accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle53_1.Top - ctrl.Top <= 10 And triangle53_1.Top - ctrl.Top >= -10 And triangle53_1.Left - (ctrl.Left - 30) <= 10 And triangle53_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_1.Top = ctrl.Top
                                        ' Left - 30 puts the tile in the slot left of the anchor,
                                        ' and it is then disabled as placed.
                                        triangle53_1.Left = ctrl.Left - 30
                                        triangle53_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and it is not among the
                                        ' fields cleared at the top of the handler.
                                        gauche = 1
                                    Else
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the snapped tile: an exact match 30 pixels further left on
            ' the same Top, using its d-suffixed key, with any couleur from 1 to 4 accepted. The
            ' value goes to chiffre3d for row two, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check is the same as in the first attempt, filling chiffre4h and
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
                                    If triangle53_1.Top + 53 = ctrl3.Top And triangle53_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            triangle53_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy check against odd-numbered tiles as in the first attempt, run
            ' after both neighbour scans.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                    triangle53_1.Enabled = True
                                    triangle53_1.Top = triangle53_2.Top
                                    triangle53_1.Left = triangle53_2.Left
                                    triangle53_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second attempt. This calculsolo is a separate local from the first
            ' attempt's, because each is declared inside its own If block. Row one pairs the
            ' anchor's chiffre2g with this tile's chiffre1d, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calculsolo As New calculseul
                calculsolo.Show()
                If operation = 1 Then
                calculsolo.chiffre1.Text = chiffre2g
                    calculsolo.chiffre2.Text = chiffre1d
                    calculsolo.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first again; for example, chiffre2g = 2 and chiffre1d = 1 gives 2 -
                    ' 1.
                    If chiffre2g > chiffre1d Then
                    calculsolo.chiffre1.Text = chiffre2g
                        calculsolo.chiffre2.Text = chiffre1d
                    Else
                    calculsolo.chiffre1.Text = chiffre1d
                        calculsolo.chiffre2.Text = chiffre2g
                    End If
                    calculsolo.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                    calculsolo.chiffre1.Text = chiffre2g
                        calculsolo.chiffre2.Text = chiffre1d

                    Else
                    calculsolo.chiffre1.Text = chiffre1d
                        calculsolo.chiffre2.Text = chiffre2g
                    End If
                    calculsolo.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                    calculsolo.chiffre1.Text = chiffre2g
                        calculsolo.chiffre2.Text = chiffre1d
                    Else
                    calculsolo.chiffre1.Text = chiffre1d
                        calculsolo.chiffre2.Text = chiffre2g
                    End If
                    calculsolo.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                    calculsolo.chiffre3.Text = chiffre3d
                        calculsolo.chiffre4.Text = chiffre1g
                        calculsolo.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                        calculsolo.chiffre3.Text = chiffre3d
                            calculsolo.chiffre4.Text = chiffre1g
                        Else
                        calculsolo.chiffre3.Text = chiffre1g
                            calculsolo.chiffre4.Text = chiffre3d
                        End If
                        calculsolo.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                        calculsolo.chiffre3.Text = chiffre3d
                            calculsolo.chiffre4.Text = chiffre1g

                        Else
                        calculsolo.chiffre3.Text = chiffre1g
                            calculsolo.chiffre4.Text = chiffre3d
                        End If
                        calculsolo.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                        calculsolo.chiffre3.Text = chiffre3d
                            calculsolo.chiffre4.Text = chiffre1g
                        Else
                        calculsolo.chiffre3.Text = chiffre1g
                            calculsolo.chiffre4.Text = chiffre3d
                        End If
                        calculsolo.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                    calculsolo.chiffre5.Text = chiffre4h
                        calculsolo.chiffre6.Text = chiffre1b
                        calculsolo.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                        calculsolo.chiffre5.Text = chiffre4h
                            calculsolo.chiffre6.Text = chiffre1b
                        Else
                        calculsolo.chiffre5.Text = chiffre1b
                            calculsolo.chiffre6.Text = chiffre4h
                        End If
                        calculsolo.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                        calculsolo.chiffre5.Text = chiffre4h
                            calculsolo.chiffre6.Text = chiffre1b

                        Else
                        calculsolo.chiffre5.Text = chiffre1b
                            calculsolo.chiffre6.Text = chiffre4h
                        End If
                    calculsolo.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                        calculsolo.chiffre5.Text = chiffre4h
                            calculsolo.chiffre6.Text = chiffre1b
                        Else
                        calculsolo.chiffre5.Text = chiffre1b
                            calculsolo.chiffre6.Text = chiffre4h
                        End If
                    calculsolo.signe3.Text = ":"
                    End If
                End If

                ' The same placeholder rules as in the first attempt, driven by trd2 and trh2.
                If trd2 = 0 Then
                calculsolo.chiffre3.Text = "/"
                    calculsolo.chiffre4.Text = "/"
                calculsolo.resultat2.Text = "/"
                calculsolo.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                calculsolo.chiffre5.Text = "/"
                    calculsolo.chiffre6.Text = "/"
                calculsolo.resultat3.Text = "/"
                calculsolo.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                calculsolo.total.Text = "/"
                calculsolo.total.Enabled = False
                End If

                ' The same m-label prefix rule, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calculsolo.m1.Text = nombrechiffre & " x"
                    calculsolo.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsolo.m3.Text = nombrechiffre & " x"
                        calculsolo.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsolo.m5.Text = nombrechiffre & " x"
                        calculsolo.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

            ' Third attempt, only when neither side snap happened: the tile snaps into the slot 53
            ' pixels above an anchor. The test needs Top - anchor.Top + 53 and Left - anchor.Left
            ' both within ±10. Example: an anchor at Top 300, Left 100 and a tile at Top 250, Left
            ' 104 gives 250 - 300 + 53 = 3 and 4, so the tile snaps to Top 247, Left 100. The
            ' anchor's h-suffixed key is used, and only couleur 1 or 4 is accepted.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61
                    For b = 2 To 6 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Me.Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle53_1.Top - ctrl.Top + 53 <= 10 And triangle53_1.Top - ctrl.Top + 53 >= -10 And triangle53_1.Left - ctrl.Left <= 10 And triangle53_1.Left - ctrl.Left >= -10 Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre2h = chiffreh
                                            ' Top - 53 lifts the tile exactly one row above the
                                            ' anchor, at the same Left.
                                            triangle53_1.Top = ctrl.Top - 53
                                            triangle53_1.Left = ctrl.Left
                                            triangle53_1.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle53_1.Top = triangle53_2.Top
                                            triangle53_1.Left = triangle53_2.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Left-hand neighbour of the raised tile, checked as in the second attempt; a
                ' match fills chiffre3d and sets trd3.
                If trg3 = 1 Then
                    For c = 1 To 61
                        For d = 2 To 6 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Me.Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle53_1.Left - 30 = ctrl2.Left And triangle53_1.Top = ctrl2.Top Then
                                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                Call chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle53_1.Top = triangle53_2.Top
                                                triangle53_1.Left = triangle53_2.Left
                                                triangle53_1.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Right-hand neighbour of the raised tile, checked as in the first attempt. A
                ' match fills chiffre3g and also sets trd3, so trd3 = 1 means at least one side
                ' neighbour matched. No lower-neighbour scan runs in this attempt.
                If trg3 = 1 Then
                    For f = 1 To 61
                        For g = 2 To 6 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Me.Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()
                                        If triangle53_1.Left + 30 = ctrl3.Left And triangle53_1.Top = ctrl3.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                Call chiffrage()
                                                chiffre3g = chiffreg
                                                trd3 = 1
                                            Else
                                                triangle53_1.Top = triangle53_2.Top
                                                triangle53_1.Left = triangle53_2.Left
                                                triangle53_1.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' The occupancy check is repeated for the raised position.
                For h = 1 To 61
                    For i = 1 To 5 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Me.Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle53_1.Top = ctrl4.Top And triangle53_1.Left = ctrl4.Left And ctrl4.Name <> "triangle53_1" Then
                                        triangle53_1.Enabled = True
                                        triangle53_1.Top = triangle53_2.Top
                                        triangle53_1.Left = triangle53_2.Left
                                        triangle53_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' Form for the third attempt: row one pairs the anchor's chiffre2h with this
                ' tile's chiffre1b.
                If trg3 = 1 Then
                    Dim calculsolo As New calculseul
                    calculsolo.Show()
                    If operation = 1 Then
                    calculsolo.chiffre1.Text = chiffre2h
                        calculsolo.chiffre2.Text = chiffre1b
                        calculsolo.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' With chiffre1b = 4, an anchor value of 6 gives 6 - 4, and an anchor
                        ' value of 3 gives 4 - 3.
                        If chiffre2h > chiffre1b Then
                        calculsolo.chiffre1.Text = chiffre2h
                            calculsolo.chiffre2.Text = chiffre1b
                        Else
                        calculsolo.chiffre1.Text = chiffre1b
                            calculsolo.chiffre2.Text = chiffre2h
                        End If
                        calculsolo.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                        calculsolo.chiffre1.Text = chiffre2h
                            calculsolo.chiffre2.Text = chiffre1b

                    Else
                        calculsolo.chiffre1.Text = chiffre1b
                            calculsolo.chiffre2.Text = chiffre2h
                        End If
                        calculsolo.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2h > chiffre1b Then
                        calculsolo.chiffre1.Text = chiffre2h
                            calculsolo.chiffre2.Text = chiffre1b
                        Else
                        calculsolo.chiffre1.Text = chiffre1b
                            calculsolo.chiffre2.Text = chiffre2h
                        End If
                        calculsolo.signe1.Text = ":"
                    End If

                    ' Row two is filled when trd3 is 1, using chiffre3d with this tile's
                    ' chiffre1g.
                    If trd3 = 1 Then
                        If operation = 1 Then
                        calculsolo.chiffre3.Text = chiffre3d
                            calculsolo.chiffre4.Text = chiffre1g
                            calculsolo.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                            calculsolo.chiffre3.Text = chiffre3d
                                calculsolo.chiffre4.Text = chiffre1g
                            Else
                            calculsolo.chiffre3.Text = chiffre1g
                                calculsolo.chiffre4.Text = chiffre3d
                            End If
                            calculsolo.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                            calculsolo.chiffre3.Text = chiffre3d
                                calculsolo.chiffre4.Text = chiffre1g

                        Else
                            calculsolo.chiffre3.Text = chiffre1g
                                calculsolo.chiffre4.Text = chiffre3d
                            End If
                            calculsolo.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                            calculsolo.chiffre3.Text = chiffre3d
                                calculsolo.chiffre4.Text = chiffre1g
                            Else
                            calculsolo.chiffre3.Text = chiffre1g
                                calculsolo.chiffre4.Text = chiffre3d
                            End If
                            calculsolo.signe2.Text = ":"
                        End If
                    End If

                    If trh3 = 1 Then
                        If operation = 1 Then
                        calculsolo.chiffre5.Text = chiffre4h
                            calculsolo.chiffre6.Text = chiffre1b
                            calculsolo.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4h > chiffre1b Then
                            calculsolo.chiffre5.Text = chiffre4h
                                calculsolo.chiffre6.Text = chiffre1b
                            Else
                            calculsolo.chiffre5.Text = chiffre1b
                                calculsolo.chiffre6.Text = chiffre4h
                            End If
                            calculsolo.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = CInt(Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                            calculsolo.chiffre5.Text = chiffre4h
                                calculsolo.chiffre6.Text = chiffre1b

                        Else
                            calculsolo.chiffre5.Text = chiffre1b
                                calculsolo.chiffre6.Text = chiffre4h
                            End If
                        calculsolo.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4h > chiffre1b Then
                            calculsolo.chiffre5.Text = chiffre4h
                                calculsolo.chiffre6.Text = chiffre1b
                            Else
                            calculsolo.chiffre5.Text = chiffre1b
                                calculsolo.chiffre6.Text = chiffre4h
                            End If
                        calculsolo.signe3.Text = ":"
                        End If
                    End If

                    ' Placeholders as before, driven by trd3 and trh3.
                    If trd3 = 0 Then
                    calculsolo.chiffre3.Text = "/"
                        calculsolo.chiffre4.Text = "/"
                    calculsolo.resultat2.Text = "/"
                    calculsolo.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                    calculsolo.chiffre5.Text = "/"
                        calculsolo.chiffre6.Text = "/"
                    calculsolo.resultat3.Text = "/"
                    calculsolo.resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                    calculsolo.total.Text = "/"
                    calculsolo.total.Enabled = False
                    End If

                    If chiffremultiple = 1 Then
                        calculsolo.m1.Text = nombrechiffre & " x"
                        calculsolo.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calculsolo.m3.Text = nombrechiffre & " x"
                            calculsolo.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calculsolo.m5.Text = nombrechiffre & " x"
                            calculsolo.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If

        ' Every refusal path above exits before this point, so compteurtriangle grows only for a
        ' snap that passed every couleur and occupancy check. The new count is written to the
        ' compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle
        End If

        ' No attempt snapped: the tile goes back to triangle53_2's position. This path does not
        ' change the tile's Enabled state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle53_1.Top = Me.triangle53_2.Top
            Me.triangle53_1.Left = Me.triangle53_2.Left
        End If
    End Sub

End Class
