' Handles the release of the draggable tile triangle49_3 on Panel1. It tries to lock the tile
' against a tile already placed, then opens a calculseul form showing the calculations formed by
' the touching sides. Three placements are tried in a fixed order: to the right of a placed tile,
' then to its left, then above it. Each later attempt runs only when no earlier one snapped. Each
' attempt snaps with a 10-pixel tolerance, tests the colour code of the touching side through
' couleur1, couleur_triangle and couleur, reads side numbers through chiffre and chiffrage, then
' looks for further neighbours at exact offsets of 30 pixels across and 53 down. A success bumps
' compteurtriangle and fills one form according to the shared operation setting, while a colour
' mismatch or an occupied spot sends the tile back to triangle49_2's position.
Partial Public Class jeua3

    ''' <summary>
    ''' The tr flags and the chiffre2x, chiffre3x and chiffre4x values are not locals, so the search
    ''' loops pass their results to the form-filling blocks through them. Every Exit Sub after the
    ''' right-button branch first moves the tile back to triangle49_2's position and leaves
    ''' compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle49_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_3.MouseUpEvent
        ' At most one of these forms is created per call, because calc needs trg1 = 1, calc2 needs
        ' trg1 = 0 with trg2 = 1, and calc3 needs both at 0 with trg3 = 1.
        Dim calc, calc2, calc3 As calculseul
        ' The right button swaps in triangle49_4 and leaves the method, so the snapping below does
        ' not run for this tile.
        If e.button = 2 Then
            triangle49_3.Visible = False
            triangle49_4.Visible = True
            triangle49_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; any other button except 2 still runs all
        ' the snapping below with the flag untouched.
        If e.button = 1 Then _mouseDown = False
        ' These flags live outside this method, so they are cleared on every release or a previous
        ' drop's matches would leak into this one. trgN marks a snap in attempt N, trdN a side
        ' neighbour and trhN a neighbour found in that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers on this tile's own sides: chiffre1g is always paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, and chiffre1b with an h value when the forms are
        ' filled.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 1
        ' Attempt 1 scans the even-numbered names triangle1_2 to triangle61_6, which is 61 x 3 =
        ' 183 names, and for each name walks all of Panel1's controls to find the one carrying it.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a tile when it snaps it, so a disabled tile is
                        ' treated as placed. Only tiles whose Top is more than one triangle1_1
                        ' height above socle1's Top can serve as the anchor.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives coul12_4d. couleur1 is set before
                            ' couleur_triangle is called, and couleur is tested right after.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The tile must lie within 10 pixels, both vertically and
                            ' horizontally, of the spot 30 pixels right of the anchor. With the
                            ' anchor at Top 200, Left 110, the target is Left 140, so a drop at
                            ' Top 205, Left 142 gives differences 5 and 2 and snaps to 200, 140.
                            If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left + 30) <= 10 And triangle49_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 are accepted on the anchor's d side. Any
                                ' other code inside the window rejects the drop at once, so the
                                ' left and above attempts are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre naming the same side, and
                                    ' the chiffred it leaves is kept in chiffre2d for row 1 of the
                                    ' form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly, so the equality tests below can
                                    ' match neighbours at 30- and 53-pixel offsets. The scan keeps
                                    ' going after a snap, so any later name also inside the window
                                    ' is compared against this new position.
                                    triangle49_3.Top = ctrl.Top
                                    triangle49_3.Left = ctrl.Left + 30
                                    triangle49_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the tile goes back to triangle49_2's position,
                                    ' the resting spot every failure path in this handler uses.
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile snapped, look for a placed tile exactly 30 pixels to its right at the same
        ' Top. No tolerance is used here, so only tiles sitting exactly on those coordinates
        ' count.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a right-hand neighbour the touching side is its g side, so
                                ' the colour key ends in g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle49_3.Left + 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                    ' Any of codes 1 to 4 is accepted on a g side. Another code
                                    ' undoes the snap, re-enables the tile and ends the handler,
                                    ' so no form is shown.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The value chiffrage leaves in chiffreg becomes row 2's
                                        ' first operand.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, look for a placed tile exactly 53 pixels below with the same Left. Its h side is
        ' tested, and only codes 3 and 4 are accepted there.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' The lower neighbour's value is kept in chiffre4h for row
                                        ' 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        triangle49_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the odd-numbered names triangle1_1 to triangle61_5: if a placed
        ' tile already sits at exactly this tile's position, the drop is undone. The name test
        ' skips this tile itself, which is odd-numbered and may already be disabled by the snap
        ' above.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                ' Enabled is restored because the snap above may already have
                                ' disabled the tile.
                                triangle49_3.Enabled = True
                                triangle49_3.Top = triangle49_2.Top
                                triangle49_3.Left = triangle49_2.Left
                                triangle49_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Form for attempt 1. Row 1 pairs the anchor's chiffre2d with chiffre1g, row 2 the right
        ' neighbour's chiffre3g with chiffre1d, and row 3 the lower neighbour's chiffre4h with
        ' chiffre1b.
        If trg1 = 1 Then
            ' The form is shown before its labels are set, so the texts are written onto a form
            ' already on screen.
            calc = New calculseul()
            calc.Show()
            ' operation picks the sign. With 1 the values are added. With 2 (subtract) and 4
            ' (divide) the larger value goes first, so chiffre2d = 5 against chiffre1g = 8 reads 8
            ' - 5, and equal values put this tile's own number first. With 3 the values are
            ' multiplied in a random order.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Rnd = 0.7 gives
                ' Int(2.4) = 2, which puts this tile's value first. Randomize reseeds from the
                ' system timer before each draw.
                Randomize()
                mul = (Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If
            ' Rows 2 and 3 follow the same four-way pattern and are filled only when the matching
            ' neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"

                End If
            End If
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"

                End If
            End If
            ' A missing neighbour shows "/" in both operands and in the result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only row 1 is in use, the total box is marked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used operand gets a label holding nombrechiffre
            ' followed by " x". The labels of rows marked "/" are left as they are.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If


        '///////////////////////////////////faire partir un calcul de la gauche vers la droite

        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 found no anchor. It places the tile 30 pixels
            ' left of a placed tile, touching that tile's g side, where codes 1 to 4 are accepted.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same 10-pixel window as attempt 1, but centred on ctrl.Left - 30
                                ' instead of ctrl.Left + 30.
                                If triangle49_3.Top - ctrl.Top <= 10 And triangle49_3.Top - ctrl.Top >= -10 And triangle49_3.Left - (ctrl.Left - 30) <= 10 And triangle49_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g value goes to chiffre2g and is paired
                                        ' with chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle49_3.Top = ctrl.Top
                                        triangle49_3.Left = ctrl.Left - 30
                                        triangle49_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour check: a placed tile exactly 30 pixels further left at the same Top,
            ' touching through its d side. Only codes 1 and 4 are accepted, and its value goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower neighbour check, identical to attempt 1's: exactly 53 pixels below, h side,
            ' codes 3 or 4, value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle49_3.Top + 53 = ctrl3.Top And triangle49_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as in attempt 1, run against the position attempt 2 left the
            ' tile at.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 2, mirroring attempt 1 with the sides swapped. Row 1 pairs the
            ' anchor's chiffre2g with chiffre1d, row 2 the left neighbour's chiffre3d with
            ' chiffre1g, and row 3 is built as before.
            If trg2 = 1 Then
                calc2 = New calculseul()
                calc2.Show()
                ' Same sign rules as in attempt 1: larger value first for 2 and 4, random order
                ' for 3.
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"

                End If
                ' Row 2 is filled only when a left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"

                    End If
                End If
                ' Empty rows are blanked and disabled exactly as in the first form.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If

                ' The multiple labels follow the same rule as in attempt 1, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Attempt 3 runs only when neither side placement found an anchor. It places the tile
        ' directly above a placed tile, touching that tile's h side, where codes 3 or 4 are
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window is on Top - ctrl.Top + 53, that is a target Top of
                                ' ctrl.Top - 53, and on Left with no offset. An anchor at Top 300,
                                ' Left 110 with a drop at Top 250, Left 105 gives differences 3
                                ' and -5 and snaps the tile to 247, 110.
                                If triangle49_3.Top - ctrl.Top + 53 <= 10 And triangle49_3.Top - ctrl.Top + 53 >= -10 And triangle49_3.Left - ctrl.Left <= 10 And triangle49_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' The anchor's h value goes to chiffre2h and is paired
                                        ' with chiffre1b in row 1.
                                        chiffre2h = chiffreh
                                        triangle49_3.Top = ctrl.Top - 53
                                        triangle49_3.Left = ctrl.Left
                                        triangle49_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_3.Top = triangle49_2.Top
                                        triangle49_3.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours are then looked up at exact 30-pixel offsets. A tile to the left is
            ' read through its d side with codes 1 or 4 and its value stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle49_3.Left - 30 = ctrl2.Left And triangle49_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A tile to the right is read through its g side with codes 1 to 4 and its value
            ' stored in chiffre3g. A match on either side sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle49_3.Left + 30 = ctrl3.Left And triangle49_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_3.Top = triangle49_2.Top
                                            triangle49_3.Left = triangle49_2.Left
                                            triangle49_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check, run against the position attempt 3 left the tile at.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_3.Top = ctrl4.Top And triangle49_3.Left = ctrl4.Left And ctrl4.Name <> "triangle49_3" Then
                                    triangle49_3.Enabled = True
                                    triangle49_3.Top = triangle49_2.Top
                                    triangle49_3.Left = triangle49_2.Left
                                    triangle49_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 3. Row 1 pairs the anchor's chiffre2h with chiffre1b, and row 2,
            ' when trd3 is 1, is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                calc3 = New calculseul()
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"

                    End If
                End If
                ' Empty rows are blanked and disabled exactly as in the other two forms.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' compteurtriangle counts successful placements and its value is shown in compteur. A drop
        ' that reaches this point without any anchor leaves the count alone.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any attempt, for instance after a drop far from every placed
        ' tile, so the tile returns to triangle49_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_3.Top = triangle49_2.Top
            triangle49_3.Left = triangle49_2.Left
        End If

    End Sub

End Class
