' Handles the release of the draggable tile triangle47_4 on the jeua3 form. A right-click swaps it
' for triangle47_5. Otherwise the handler tries to snap it to the right of, to the left of, or
' below an already placed odd-numbered tile, in that order, and moves on only when the earlier
' attempt found no tile in range. Each attempt tests the code left in couleur after
' couleur_triangle is called with an edge name in couleur1. After snapping, it checks up to two
' more neighbours at exact offsets the same way, and a mismatch sends the tile back to
' triangle47_1's position. Values fetched through chiffrage are paired with the tile's own values
' 3, 2 and 7 and written into a new calculseul form according to the shared operation code, and
' each success raises the shared compteurtriangle counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The whole placement runs on mouse-up, so the tile's position at release decides everything.
    ''' The handler communicates with couleur_triangle and chiffrage only through form-level fields:
    ''' couleur1 and chiffre go in, and couleur, chiffred, chiffreg and chiffreb are read back right
    ''' after each call. Any change to those field names must be made in both places.
    ''' </summary>
    Private Sub triangle47_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_4.MouseUpEvent
        ' Right-click hides this tile and shows triangle47_5 in its place. The placement checks
        ' below do not run for triangle47_4 afterwards.
        If e.button = 2 Then
            triangle47_4.Visible = False
            triangle47_5.Visible = True
            ' BringToFront keeps the swapped-in tile drawn above its siblings in Panel1, so it is
            ' not hidden behind tiles added later in z-order.
            triangle47_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. A middle-button release, or any code other
        ' than 1 or 2, skips this step but still runs the full placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on every release because they are form-level fields. trg1,
        ' trg2 and trg3 record which of the three snap attempts succeeded. trd and trh record
        ' whether the second and third neighbour of that attempt matched. Stale values from an
        ' earlier release would otherwise open extra rows in the calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own values for its left, right and top edges. Each one is the
        ' partner operand for the value read from whichever neighbour touches that edge. For
        ' example, in the first attempt chiffre2d is paired with chiffre1g (3), chiffre3g with
        ' chiffre1d (2), and chiffre4b with chiffre1h (7).
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7
        ' First attempt: place the tile directly to the right of an odd-numbered tile. The outer
        ' loops build every name from triangle1_1 to triangle61_5 using only suffixes 1, 3 and 5.
        ' Each name is then matched against every control in Panel1, so the cost is 183 names
        ' times the control count.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how this handler recognises a tile that is already
                        ' placed, and it is the same state it gives triangle47_4 on a successful
                        ' snap. The height test only allows a snap while the dropped tile sits
                        ' more than one tile height above socle1. With socle1.Top at 500 and a
                        ' height of 50, Top must be below 450.
                        If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, because Mid returns whatever characters remain when
                            ' fewer than 12 are left. For "triangle12_3" this builds "coul12_3d",
                            ' the right-edge entry of the neighbour that faces this tile's left
                            ' side.
                            couleur1 = "coul" & (Mid(triangle, 9, 12) & "d")
                            ' couleur1 is the only input passed to couleur_triangle, and couleur
                            ' is tested right after the call. The two statements must stay in this
                            ' order.
                            couleur_triangle()
                            ' The tolerance is ±10 pixels on both axes around the slot 30 pixels
                            ' to the right of the neighbour. With the neighbour at Left 100, Top
                            ' 200, a drop at Left 135, Top 195 gives differences of 5 and −5 and
                            ' snaps. A drop at Left 145 gives 15 and does not.
                            If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left + 30) <= 10 And triangle47_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted for this edge. Any other code
                                ' rejects the drop outright rather than trying the remaining
                                ' attempts.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same coul-suffix-d key now goes to chiffrage, and its
                                    ' result is copied out of chiffred at once. A later chiffrage
                                    ' call would overwrite that field.
                                    chiffre = "coul" & (Mid(triangle, 9, 12) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle47_4.Top = ctrl.Top
                                    triangle47_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, and this is the state
                                    ' the overlap checks and the other searches look for. The loop
                                    ' keeps scanning after this, so a second odd tile within range
                                    ' could re-snap and re-read the values.
                                    triangle47_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle47_1's
                                    ' position. Exit Sub skips the counter update and never shows
                                    ' a calculation form. Enabled is not restored here, so a tile
                                    ' already disabled by an earlier match in the same scan stays
                                    ' disabled.
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After snapping, the second neighbour is looked for with exact coordinates, without
        ' tolerance, since the tile now sits on the grid. The left edge of the tile 30 pixels to
        ' the right must face this tile's right edge.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's left-edge entry ("g") is used, because that
                                ' edge touches triangle47_4's right side.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' An exact equality is required. A neighbour that is one pixel off
                                ' counts as absent and leaves trd1 at 0.
                                If triangle47_4.Left + 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                    ' Any of codes 1 to 4 is accepted on this edge. Other codes
                                    ' undo the placement: the tile is moved back and re-enabled,
                                    ' because it was disabled when it snapped.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        ' Re-enabling is needed because the snap disabled the
                                        ' tile. Otherwise it would stay marked as placed at its
                                        ' return position.
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The third neighbour is an odd tile exactly 53 pixels above at the same Left. Its bottom
        ' edge ("b") touches this tile's top edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                couleur_triangle()
                                ' Example: with triangle47_4 at Top 253, Left 130, a disabled odd
                                ' tile at Top 200, Left 130 matches, and a tile at Top 201 does
                                ' not.
                                If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 are accepted for a bottom edge. A
                                    ' mismatch moves the tile back, re-enables it, and ends the
                                    ' handler before any form is shown.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The overlap check looks at even-numbered tiles (suffixes 2, 4 and 6). A disabled one at
        ' exactly the same Top and Left means the slot is already taken, so the drop is undone.
        ' This check also runs when trg1 is 0, in which case it compares the unsnapped drop
        ' position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is required because triangle47_4 has an even
                            ' suffix and has just been disabled at this very position. Without it,
                            ' every successful snap would collide with itself and be undone.
                            If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle47_4" Then
                                triangle47_4.Enabled = True
                                triangle47_4.Top = triangle47_1.Top
                                triangle47_4.Left = triangle47_1.Left
                                triangle47_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul instance is created and shown for each successful placement, and any
        ' earlier one stays open. Row 1 always gets the first pair, and rows 2 and 3 are filled
        ' only when their neighbour matched.
        If trg1 = 1 Then
            Dim calcul10 As New calculseul
            calcul10.Show()
            ' Codes 1 to 4 choose +, −, × or :. Any other value leaves row 1's numbers and sign
            ' untouched, while the "/" placeholders below are still applied.
            If operation = 1 Then
                calcul10.chiffre1.Text = chiffre2d
                calcul10.chiffre2.Text = chiffre1g
                calcul10.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger value first so the result is not negative. On a
                    ' tie the else branch puts the tile's own value first, which gives the same
                    ' pair of numbers. For example, chiffre2d 5 and chiffre1g 3 show as 5 − 3.
                    If chiffre2d > chiffre1g Then
                        calcul10.chiffre1.Text = chiffre2d
                        calcul10.chiffre2.Text = chiffre1g
                    Else
                        calcul10.chiffre1.Text = chiffre1g
                        calcul10.chiffre2.Text = chiffre2d
                    End If
                    calcul10.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2·Rnd+1
                        ' lies in [1, 3) and Int yields 1 or 2 with equal chance, which picks the
                        ' factor order at random.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul10.chiffre1.Text = chiffre2d
                            calcul10.chiffre2.Text = chiffre1g
                        Else
                            calcul10.chiffre1.Text = chiffre1g
                            calcul10.chiffre2.Text = chiffre2d
                        End If
                        calcul10.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger value first, the same way as
                            ' subtraction. Nothing here checks that it divides evenly or that the
                            ' divisor is non-zero.
                            If chiffre2d > chiffre1g Then
                                calcul10.chiffre1.Text = chiffre2d
                                calcul10.chiffre2.Text = chiffre1g
                            Else
                                calcul10.chiffre1.Text = chiffre1g
                                calcul10.chiffre2.Text = chiffre2d
                            End If
                            calcul10.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only if the right neighbour matched. It pairs that neighbour's
            ' left-edge value chiffre3g with this tile's right-edge value chiffre1d, using the
            ' same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul10.chiffre3.Text = chiffre3g
                    calcul10.chiffre4.Text = chiffre1d
                    calcul10.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul10.chiffre3.Text = chiffre3g
                            calcul10.chiffre4.Text = chiffre1d
                        Else
                            calcul10.chiffre3.Text = chiffre1d
                            calcul10.chiffre4.Text = chiffre3g
                        End If
                        calcul10.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul10.chiffre3.Text = chiffre3g
                                calcul10.chiffre4.Text = chiffre1d
                            Else
                                calcul10.chiffre3.Text = chiffre1d
                                calcul10.chiffre4.Text = chiffre3g
                            End If
                            calcul10.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul10.chiffre3.Text = chiffre3g
                                    calcul10.chiffre4.Text = chiffre1d
                                Else
                                    calcul10.chiffre3.Text = chiffre1d
                                    calcul10.chiffre4.Text = chiffre3g
                                End If
                                calcul10.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's bottom value chiffre4b with this tile's top value
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul10.chiffre5.Text = chiffre4b
                    calcul10.chiffre6.Text = chiffre1h
                    calcul10.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul10.chiffre5.Text = chiffre4b
                            calcul10.chiffre6.Text = chiffre1h
                        Else
                            calcul10.chiffre5.Text = chiffre1h
                            calcul10.chiffre6.Text = chiffre4b
                        End If
                        calcul10.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul10.chiffre5.Text = chiffre4b
                                calcul10.chiffre6.Text = chiffre1h
                            Else
                                calcul10.chiffre5.Text = chiffre1h
                                calcul10.chiffre6.Text = chiffre4b
                            End If
                            calcul10.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul10.chiffre5.Text = chiffre4b
                                    calcul10.chiffre6.Text = chiffre1h
                                Else
                                    calcul10.chiffre5.Text = chiffre1h
                                    calcul10.chiffre6.Text = chiffre4b
                                End If
                                calcul10.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables the matching
            ' result box, so only the rows that exist can be answered.
            If trd1 = 0 Then
                calcul10.chiffre3.Text = "/"
                calcul10.chiffre4.Text = "/"
                calcul10.resultat2.Text = "/"
                calcul10.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul10.chiffre5.Text = "/"
                calcul10.chiffre6.Text = "/"
                calcul10.resultat3.Text = "/"
                calcul10.resultat3.Enabled = False
            End If
            ' The total box is shut only when neither extra row exists. With at least one extra
            ' row, a total is still requested.
            If trd1 = 0 And trh1 = 0 Then
                calcul10.total.Text = "/"
                calcul10.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand in the form gets the nombrechiffre
            ' prefix followed by " x". The prefix is written to the Text of m1 and m2 always, and
            ' to m3 to m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calcul10.m1.Text = nombrechiffre & " x"
                calcul10.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul10.m3.Text = nombrechiffre & " x"
                    calcul10.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul10.m5.Text = nombrechiffre & " x"
                    calcul10.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only when the tile did not land right of a tile: place it
        ' directly to the left of an odd-numbered tile. The neighbour's left edge ("g") touches
        ' this tile's right side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the neighbour, with ±10
                                ' tolerance. A neighbour at Left 100, Top 200 takes drops from
                                ' Left 60 to 80 and Top 190 to 210, and snaps them to Left 70, Top
                                ' 200.
                                If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left - 30) <= 10 And triangle47_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any code from 1 to 4 is accepted for this edge, which is
                                    ' broader than the 2-or-4 rule of the first attempt.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_4.Top = ctrl.Top
                                        triangle47_4.Left = ctrl.Left - 30
                                        triangle47_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap and is never
                                        ' cleared in this handler, so it keeps its value for later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Now the second neighbour is a tile exactly 30 pixels further left. Its right edge
            ' ("d") must be 2 or 4, and it is paired later with this tile's left value chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The upper-neighbour check is identical to the one in the first attempt. It reuses
            ' chiffre4b and pairs it with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "b")
                                    couleur_triangle()
                                    If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same self-excluding overlap test runs again against this attempt's snap
            ' position. When trg2 is 0, it re-tests the unchanged drop position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The row pairs mirror the left-side geometry: chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4b with chiffre1h. The ordering and random rules are
            ' unchanged from the first attempt.
            If trg2 = 1 Then
                Dim calcul10 As New calculseul
                calcul10.Show()
                If operation = 1 Then
                    calcul10.chiffre1.Text = chiffre2g
                    calcul10.chiffre2.Text = chiffre1d
                    calcul10.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul10.chiffre1.Text = chiffre2g
                            calcul10.chiffre2.Text = chiffre1d
                        Else
                            calcul10.chiffre1.Text = chiffre1d
                            calcul10.chiffre2.Text = chiffre2g
                        End If
                        calcul10.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul10.chiffre1.Text = chiffre2g
                                calcul10.chiffre2.Text = chiffre1d
                            Else
                                calcul10.chiffre1.Text = chiffre1d
                                calcul10.chiffre2.Text = chiffre2g
                            End If
                            calcul10.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul10.chiffre1.Text = chiffre2g
                                    calcul10.chiffre2.Text = chiffre1d
                                Else
                                    calcul10.chiffre1.Text = chiffre1d
                                    calcul10.chiffre2.Text = chiffre2g
                                End If
                                calcul10.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre3.Text = chiffre3d
                        calcul10.chiffre4.Text = chiffre1g
                        calcul10.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul10.chiffre3.Text = chiffre3d
                                calcul10.chiffre4.Text = chiffre1g
                            Else
                                calcul10.chiffre3.Text = chiffre1g
                                calcul10.chiffre4.Text = chiffre3d
                            End If
                            calcul10.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul10.chiffre3.Text = chiffre3d
                                    calcul10.chiffre4.Text = chiffre1g
                                Else
                                    calcul10.chiffre3.Text = chiffre1g
                                    calcul10.chiffre4.Text = chiffre3d
                                End If
                                calcul10.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul10.chiffre3.Text = chiffre3d
                                        calcul10.chiffre4.Text = chiffre1g
                                    Else
                                        calcul10.chiffre3.Text = chiffre1g
                                        calcul10.chiffre4.Text = chiffre3d
                                    End If
                                    calcul10.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre5.Text = chiffre4b
                        calcul10.chiffre6.Text = chiffre1h
                        calcul10.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul10.chiffre5.Text = chiffre4b
                                calcul10.chiffre6.Text = chiffre1h
                            Else
                                calcul10.chiffre5.Text = chiffre1h
                                calcul10.chiffre6.Text = chiffre4b
                            End If
                            calcul10.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul10.chiffre5.Text = chiffre4b
                                    calcul10.chiffre6.Text = chiffre1h
                                Else
                                    calcul10.chiffre5.Text = chiffre1h
                                    calcul10.chiffre6.Text = chiffre4b
                                End If
                                calcul10.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul10.chiffre5.Text = chiffre4b
                                        calcul10.chiffre6.Text = chiffre1h
                                    Else
                                        calcul10.chiffre5.Text = chiffre1h
                                        calcul10.chiffre6.Text = chiffre4b
                                    End If
                                    calcul10.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trd2 = 0 Then
                    calcul10.chiffre3.Text = "/"
                    calcul10.chiffre4.Text = "/"
                    calcul10.resultat2.Text = "/"
                    calcul10.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul10.chiffre5.Text = "/"
                    calcul10.chiffre6.Text = "/"
                    calcul10.resultat3.Text = "/"
                    calcul10.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul10.total.Text = "/"
                    calcul10.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul10.m1.Text = nombrechiffre & " x"
                    calcul10.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul10.m3.Text = nombrechiffre & " x"
                        calcul10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul10.m5.Text = nombrechiffre & " x"
                        calcul10.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, tried only when neither side snap happened: place the tile directly below
        ' an odd-numbered tile. The neighbour's bottom edge ("b") must be code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12) & "b")
                                couleur_triangle()
                                ' The target is 53 pixels under the neighbour at the same Left,
                                ' within ±10. With the neighbour at Top 200, Left 100, a drop at
                                ' Top 258, Left 95 gives differences of 5 and −5 and snaps to Top
                                ' 253, Left 100.
                                If triangle47_4.Top - ctrl.Top - 53 <= 10 And triangle47_4.Top - ctrl.Top - 53 >= -10 And triangle47_4.Left - ctrl.Left <= 10 And triangle47_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12) & "b")
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_4.Top = ctrl.Top + 53
                                        triangle47_4.Left = ctrl.Left
                                        triangle47_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the below position the left neighbour sits exactly 30 pixels to the left, and its
            ' right edge ("d") is checked against codes 2 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The right neighbour sits exactly 30 pixels to the right, and its left edge ("g")
            ' accepts codes 1 to 4. Its value lands in chiffre4g, which fills row 3 instead of an
            ' upper neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle47_4.Left + 30 = ctrl3.Left And triangle47_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated for the below position and also excludes triangle47_4
            ' by name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper tile's bottom value chiffre2b with this tile's top value
            ' chiffre1h. Rows 2 and 3 use chiffre3d with chiffre1g and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul10 As New calculseul
                calcul10.Show()
                If operation = 1 Then
                    calcul10.chiffre1.Text = chiffre2b
                    calcul10.chiffre2.Text = chiffre1h
                    calcul10.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul10.chiffre1.Text = chiffre2b
                            calcul10.chiffre2.Text = chiffre1h
                        Else
                            calcul10.chiffre1.Text = chiffre1h
                            calcul10.chiffre2.Text = chiffre2b
                        End If
                        calcul10.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul10.chiffre1.Text = chiffre2b
                                calcul10.chiffre2.Text = chiffre1h
                            Else
                                calcul10.chiffre1.Text = chiffre1h
                                calcul10.chiffre2.Text = chiffre2b
                            End If
                            calcul10.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul10.chiffre1.Text = chiffre2b
                                    calcul10.chiffre2.Text = chiffre1h
                                Else
                                    calcul10.chiffre1.Text = chiffre1h
                                    calcul10.chiffre2.Text = chiffre2b
                                End If
                                calcul10.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre3.Text = chiffre3d
                        calcul10.chiffre4.Text = chiffre1g
                        calcul10.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul10.chiffre3.Text = chiffre3d
                                calcul10.chiffre4.Text = chiffre1g
                            Else
                                calcul10.chiffre3.Text = chiffre1g
                                calcul10.chiffre4.Text = chiffre3d
                            End If
                            calcul10.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul10.chiffre3.Text = chiffre3d
                                    calcul10.chiffre4.Text = chiffre1g
                                Else
                                    calcul10.chiffre3.Text = chiffre1g
                                    calcul10.chiffre4.Text = chiffre3d
                                End If
                                calcul10.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul10.chiffre3.Text = chiffre3d
                                        calcul10.chiffre4.Text = chiffre1g
                                    Else
                                        calcul10.chiffre3.Text = chiffre1g
                                        calcul10.chiffre4.Text = chiffre3d
                                    End If
                                    calcul10.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Unlike the side attempts, row 3 here comes from the right neighbour, so it pairs
                ' chiffre4g with the right-edge value chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul10.chiffre5.Text = chiffre4g
                        calcul10.chiffre6.Text = chiffre1d
                        calcul10.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul10.chiffre5.Text = chiffre4g
                                calcul10.chiffre6.Text = chiffre1d
                            Else
                                calcul10.chiffre5.Text = chiffre1d
                                calcul10.chiffre6.Text = chiffre4g
                            End If
                            calcul10.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calcul10.chiffre5.Text = chiffre4g
                                    calcul10.chiffre6.Text = chiffre1d
                                Else
                                    calcul10.chiffre5.Text = chiffre1d
                                    calcul10.chiffre6.Text = chiffre4g
                                End If
                                calcul10.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul10.chiffre5.Text = chiffre4g
                                        calcul10.chiffre6.Text = chiffre1d
                                    Else
                                        calcul10.chiffre5.Text = chiffre1d
                                        calcul10.chiffre6.Text = chiffre4g
                                    End If
                                    calcul10.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If


                ' The same placeholder rules apply, now driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul10.chiffre3.Text = "/"
                    calcul10.chiffre4.Text = "/"
                    calcul10.resultat2.Text = "/"
                    calcul10.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul10.chiffre5.Text = "/"
                    calcul10.chiffre6.Text = "/"
                    calcul10.resultat3.Text = "/"
                    calcul10.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul10.total.Text = "/"
                    calcul10.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul10.m1.Text = nombrechiffre & " x"
                    calcul10.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul10.m3.Text = nombrechiffre & " x"
                        calcul10.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul10.m5.Text = nombrechiffre & " x"
                        calcul10.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No attempt snapped, either because no placed odd tile was in range or because the tile
        ' was dropped too low, so it returns to triangle47_1's position. Enabled is left as it is,
        ' since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_4.Top = triangle47_1.Top
            triangle47_4.Left = triangle47_1.Left
        End If
        ' The counter rises once per release that ends here with a snap. Every rejection path
        ' exits earlier, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
