' Handles the release of the draggable tile triangle9_6 on the board in Panel1. It tries to snap
' the tile against a tile already placed there, then builds arithmetic exercises from the numbers
' on the edges that touch. Three snap attempts run in order, each only when the earlier ones
' failed: a placed tile on its left, then one on its right, then one above it. After a snap, the
' two remaining edges are checked at exact offsets. A neighbour whose colour code does not fit
' sends the tile back to triangle9_1's position and ends the handler. Otherwise one calculseul
' form opens with up to three number pairs and the counter rises; couleur_triangle and chiffrage
' are fed through the fields couleur1 and chiffre and read back through couleur and chiffreg,
' chiffred or chiffreb.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-click case, the handler always ends in one of two ways. Either the tile
    ''' is snapped and disabled at an exact offset from a placed tile, or it is moved back to
    ''' triangle9_1's Top and Left.
    ''' </summary>
    Private Sub triangle9_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_6.MouseUpEvent
        ' The right button hides this tile and shows triangle9_1 in its place. The handler leaves
        ' here, so the placement search below does not run.
        If e.button = 2 Then
            triangle9_6.Visible = False
            triangle9_1.Visible = True
            triangle9_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' goes on to the placement search, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' cal, cal2 and cal3 belong to the first, second and third snap attempt. At most one of
        ' them is created per release, because each attempt runs only when the earlier ones did
        ' not snap.
        Dim cal As calculseul
        Dim cal2 As calculseul
        Dim cal3 As calculseul
        ' These nine flags record what this release found. trg1, trg2 and trg3 mark which snap
        ' attempt succeeded, and the trd and trh flags of the same number mark whether the second
        ' and third edges also matched. They are cleared first so that nothing from an earlier
        ' release carries over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own edge numbers: 4 on its g side, 5 on its d side and 9 on its h
        ' side. Each exercise row pairs one of them with the number read from the touching edge of
        ' a neighbour.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 9
        ' Builds the names triangle1_1 to triangle61_5, using odd second parts only, which gives
        ' 183 names. Each name is compared against every control in Panel1, and a disabled control
        ' counts as a tile already on the board.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A snap is only allowed while the tile's Top is above socle1.Top minus
                        ' one tile height. A tile dropped lower than that is not attached by this
                        ' attempt.
                        If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", naming the d edge of that
                            ' placed tile. couleur is read after the call, and it is refreshed for
                            ' every disabled candidate, not only those within snap range.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the spot 30 pixels right of the
                            ' placed tile, at the same Top. Example: a placed tile at Left 100,
                            ' Top 195 and this tile at Left 135, Top 200 give 135 - 130 = 5 and
                            ' 200 - 195 = 5. Both are inside the window, so the tile snaps to Left
                            ' 130, Top 195.
                            If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And triangle9_6.Left - (ctrl.Left + 30) <= 10 And triangle9_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 are accepted on a d edge. The other checks accept
                                ' 1 or 4 on g edges and 3 or 4 on b edges, so code 4 fits against
                                ' any side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads chiffre and leaves the edge number in
                                    ' chiffred. That number is kept in chiffre2d for the first
                                    ' exercise row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets the exact offset and disables the tile, so
                                    ' later scans treat it as placed. The loops keep running
                                    ' afterwards, which means later candidates are tested against
                                    ' this new exact position.
                                    triangle9_6.Top = ctrl.Top
                                    triangle9_6.Left = ctrl.Left + 30
                                    triangle9_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on an in-range neighbour returns the tile and
                                    ' leaves at once, so no form opens and the counter does not
                                    ' change. Enabled is not touched on this path.
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Checks the right-hand neighbour, needed only after a snap has fixed the position. The
        ' match must be exact: a placed tile whose Left is 30 greater at the same Top, read
        ' through its g edge. No height test is applied in this scan.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled, that is placed, controls can be neighbours. Enabled
                            ' tiles with the same name pattern are ignored.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle9_6.Left + 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                    ' On a mismatch the tile is re-enabled as well as moved back,
                                    ' which undoes the disable done by the snap. trg1 stays 1, but
                                    ' the early exit skips both the form and the counter.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Checks the upper neighbour: a placed tile exactly 53 pixels higher at the same Left,
        ' read through its b edge. 53 is the same vertical step the third snap attempt uses.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' This overwrites chiffre4b, the same field that the
                                        ' second attempt's upper check writes. Only one attempt
                                        ' can snap per release, so the value read for row 3 comes
                                        ' from this release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        triangle9_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over names with even second parts. If another placed tile sits at exactly
        ' this Top and Left, the drop is undone. It runs whether or not trg1 was set, and before
        ' any form opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops this tile from matching itself. Its own name has
                            ' an even second part, and it is disabled after a snap.
                            If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_6" Then
                                triangle9_6.Enabled = True
                                triangle9_6.Top = triangle9_1.Top
                                triangle9_6.Left = triangle9_1.Left
                                triangle9_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ''fin 

        If trg1 = 1 Then
            'Trigonono
            cal = New calculseul
            ' Timer2 is started and valide.Text set to "1" only when a placement opens a form,
            ' here and in the other two attempts.
            cal.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the left neighbour's d number with this tile's g number, 4. Operation 1
            ' keeps that order with "+", while 2 and 4 put the larger value first. For chiffre2d =
            ' 7 the form shows 7 - 4; for chiffre2d = 2 it shows 4 - 2.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else

                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' either 1 or 2. It picks the order of the two factors at random, after Randomize
                ' reseeds the generator from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For division the same larger-first rule applies, so 9 and 4 would be shown as 9
                ' : 4.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs that tile's g number
            ' with this tile's d number, 5, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    cal.chiffre3.Text = chiffre3g
                    cal.chiffre4.Text = chiffre1d
                    cal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cal.chiffre3.Text = chiffre3g
                        cal.chiffre4.Text = chiffre1d
                    Else
                        cal.chiffre3.Text = chiffre1d
                        cal.chiffre4.Text = chiffre3g
                    End If
                    cal.signe2.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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
            ' Row 3 is filled only when the upper neighbour matched. It pairs that tile's b number
            ' with this tile's h number, 9.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4b
                    cal.chiffre6.Text = chiffre1h
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cal.chiffre5.Text = chiffre4b
                        cal.chiffre6.Text = chiffre1h
                    Else
                        cal.chiffre5.Text = chiffre1h
                        cal.chiffre6.Text = chiffre4b
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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
            ' Rows without a matching neighbour show "/" and have their result box disabled. When
            ' both extra rows are missing, the total box is disabled too, leaving only row 1 to
            ' answer.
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
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre & " x" in its two m
            ' labels. Rows 2 and 3 get them only when their flag is set, so "/" rows stay bare.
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
            'fin trigonono
        End If
        'gauche
        If trg1 = 0 Then
            ' Second attempt, reached only when the first did not snap. The tile must be within
            ' ±10 pixels of the spot 30 pixels left of a placed tile, read through that tile's g
            ' edge with codes 1 or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: a placed tile at Left 200, Top 100 and this tile at
                                ' Left 165, Top 108 give 165 - 170 = -5 and 8. Both are within
                                ' ±10, so the tile snaps to Left 170, Top 100.
                                If triangle9_6.Top - ctrl.Top <= 10 And triangle9_6.Top - ctrl.Top >= -10 And triangle9_6.Left - (ctrl.Left - 30) <= 10 And triangle9_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_6.Top = ctrl.Top
                                        triangle9_6.Left = ctrl.Left - 30
                                        triangle9_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt and is never
                                        ' cleared in this handler.
                                        gauche = 1


                                    Else
                                        ' As in the first attempt, a wrong colour in range returns
                                        ' the tile without changing Enabled and exits before any
                                        ' form.
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here the first neighbour is on the right. The second edge to check is therefore a
            ' placed tile exactly 30 pixels to the left, read through its d edge.
            If trg2 = 1 Then
                ''droit
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third edge is again a placed tile exactly 53 pixels above at the same Left, read
            ' through its b edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle9_6.Top - 53 = ctrl3.Top And triangle9_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same exact-overlap check as in the first attempt, but run only inside this
            ' branch, after the neighbour checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                'Trigonono
                cal2 = New calculseul
                ' Rows for this attempt pair three sets of numbers. Row 1 is the right neighbour's
                ' g number with this tile's d (5), row 2 the left neighbour's d with g (4), and
                ' row 3 the upper neighbour's b with h (9).
                cal2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 uses the same ordering rules as before: "+" keeps the order, "-" and ":"
                ' put the larger first, and "x" is shuffled.
                If operation = 1 Then
                    cal2.chiffre1.Text = chiffre2g
                    cal2.chiffre2.Text = chiffre1d
                    cal2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else

                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal2.chiffre1.Text = chiffre2g
                        cal2.chiffre2.Text = chiffre1d
                    Else
                        cal2.chiffre1.Text = chiffre1d
                        cal2.chiffre2.Text = chiffre2g
                    End If
                    cal2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when trd2 was set by the left-neighbour check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal2.chiffre3.Text = chiffre3d
                        cal2.chiffre4.Text = chiffre1g
                        cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal2.chiffre3.Text = chiffre3d
                            cal2.chiffre4.Text = chiffre1g
                        Else
                            cal2.chiffre3.Text = chiffre1g
                            cal2.chiffre4.Text = chiffre3d
                        End If
                        cal2.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal2.chiffre5.Text = chiffre4b
                        cal2.chiffre6.Text = chiffre1h
                        cal2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cal2.chiffre5.Text = chiffre4b
                            cal2.chiffre6.Text = chiffre1h
                        Else
                            cal2.chiffre5.Text = chiffre1h
                            cal2.chiffre6.Text = chiffre4b
                        End If
                        cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Missing rows get "/" and disabled result boxes, decided by trd2 and trh2.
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
                'fin trigonono
            End If
        End If
        'boule
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, only when neither side snap happened. A placed tile must be about 53
            ' pixels above, read through its b edge with codes 3 or 4. Example: a placed tile at
            ' Top 100, Left 60 and this tile at Top 150, Left 64 give 150 - 100 - 53 = -3 and 4.
            ' Both are within ±10, so the tile snaps to Top 153, Left 60.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                If triangle9_6.Top - ctrl.Top - 53 <= 10 And triangle9_6.Top - ctrl.Top - 53 >= -10 And triangle9_6.Left - ctrl.Left <= 10 And triangle9_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the tile exactly one 53-pixel step below
                                        ' the placed tile, at the same Left.
                                        triangle9_6.Top = ctrl.Top + 53
                                        triangle9_6.Left = ctrl.Left
                                        triangle9_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_6.Top = triangle9_1.Top
                                        triangle9_6.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Below a placed tile, the extra edges are the left neighbour's d edge and the right
            ' neighbour's g edge. Both are matched at exact offsets of 30 pixels.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle9_6.Left - 30 = ctrl2.Left And triangle9_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This attempt stores the right neighbour's number in chiffre4g, not chiffre4b, since
            ' the touching edge is a g edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle9_6.Left + 30 = ctrl3.Left And triangle9_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_6.Top = triangle9_1.Top
                                            triangle9_6.Left = triangle9_1.Left
                                            triangle9_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same exact-overlap check, run only inside this third branch.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_6.Top = ctrl4.Top And triangle9_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_6" Then
                                    triangle9_6.Enabled = True
                                    triangle9_6.Top = triangle9_1.Top
                                    triangle9_6.Left = triangle9_1.Left
                                    triangle9_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ''fin 

            If trg3 = 1 Then
                'Trigonono
                cal3 = New calculseul
                ' Rows here pair three sets of numbers. Row 1 is the upper tile's b number with h
                ' (9), row 2 the left neighbour's d with g (4), and row 3 the right neighbour's g
                ' with d (5).
                cal3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    cal3.chiffre1.Text = chiffre2b
                    cal3.chiffre2.Text = chiffre1h
                    cal3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else

                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cal3.chiffre1.Text = chiffre2b
                        cal3.chiffre2.Text = chiffre1h
                    Else
                        cal3.chiffre1.Text = chiffre1h
                        cal3.chiffre2.Text = chiffre2b
                    End If
                    cal3.signe1.Text = ":"
                End If
                ' Row 2 is filled only when trd3 was set by the left-neighbour check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre3.Text = chiffre3d
                        cal3.chiffre4.Text = chiffre1g
                        cal3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal3.chiffre3.Text = chiffre3d
                            cal3.chiffre4.Text = chiffre1g
                        Else
                            cal3.chiffre3.Text = chiffre1g
                            cal3.chiffre4.Text = chiffre3d
                        End If
                        cal3.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Row 3 is filled only when trh3 was set by the right-neighbour check.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal3.chiffre5.Text = chiffre4g
                        cal3.chiffre6.Text = chiffre1d
                        cal3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cal3.chiffre5.Text = chiffre4g
                            cal3.chiffre6.Text = chiffre1d
                        Else
                            cal3.chiffre5.Text = chiffre1d
                            cal3.chiffre6.Text = chiffre4g
                        End If
                        cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Missing rows get "/" and disabled result boxes, decided by trd3 and trh3.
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
                ' The m labels are filled as in the other forms, only for rows that exist.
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
                'fin trigonono
            End If
        End If
        ' No attempt snapped, so the tile returns to triangle9_1's position. This handler did not
        ' disable it, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_6.Top = triangle9_1.Top
            triangle9_6.Left = triangle9_1.Left
        End If
        ' Reaching this line with a flag set means every checked neighbour edge matched. At most
        ' one of the three flags can be 1, so each successful release raises compteurtriangle by
        ' exactly one and shows it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
