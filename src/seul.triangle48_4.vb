' Handles the mouse release on the triangle48_4 piece: a right release swaps it for triangle48_5,
' and any other release tries to dock it against pieces already fixed on Panel1. Up to three
' docking attempts run in order: against a piece on its left, against a piece on its right, then
' under a piece. A later attempt runs only when the earlier ones found no anchor. Each attempt
' checks further neighbours at exact offsets, then checks for overlap with even-numbered pieces,
' reading side colours and numbers through couleur_triangle and chiffrage via the shared couleur1,
' couleur and chiffre fields. A successful dock opens a calculseul window holding the operand
' pairs and increments the placement counter, while a rejected or missing dock sends the piece
' back to triangle48_1's position.
Partial Public Class seul
    Inherits Form

    Private Sub triangle48_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_4.MouseUpEvent
        ' One calculseul window variable per docking attempt; each is only created inside its own
        ' attempt's success block, so at most the window of the attempt that succeeded is shown on
        ' a given release.
        Dim fen_cal1 As calculseul
        Dim fen_cal2 As calculseul
        Dim fen_cal3 As calculseul
        ' Button 2 is the right button: it hides this piece and shows triangle48_5 in its place.
        ' The rest of the handler does not run after a right release.
        If e.button = 2 Then
            triangle48_4.Visible = False
            triangle48_5.Visible = True
            triangle48_5.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown on a left release ends the drag state that the other mouse handlers
        ' share, so the piece stops following the cursor before its final position is tested.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg, trd and trh flags are not declared in this handler, so they are reset on every
        ' release. Without this, a dock recorded by a previous release would make later blocks run
        ' or open a window for a position the piece no longer has.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own three side numbers are fixed: 7 on its g side, 2 on its d side, 4 on
        ' its h side. Each one is paired with the number on the facing side of a neighbour.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 4

        ' Attempt one builds every candidate name triangleN_1, triangleN_3 and triangleN_5 for N
        ' from 1 to 61, then walks all of Panel1's controls to find the one with that name, so
        ' each name costs a full pass over the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example a = 12 and b = 3 give the name "triangle12_3".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, and this handler disables the
                        ' piece itself once it docks, so disabled marks a piece already fixed in
                        ' place. The Top test keeps docking off while the piece is lower than
                        ' socle1's top minus one triangle height.
                        If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d". That key names the anchor's d
                            ' side, and couleur_triangle is called right after it, before couleur
                            ' is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor. Example: the anchor is at Left 100, Top 200 and
                            ' the piece is released at Left 137, Top 195. The differences are 7
                            ' and -5, both inside the window, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And (triangle48_4.Left - (ctrl.Left + 30) <= 10 And triangle48_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 3 and 4 on the anchor's d side are accepted
                                ' here. Any other code sends the piece back to triangle48_1's spot
                                ' and ends the handler with nothing counted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same side key through chiffre, and
                                    ' its result is read from chiffred. The value is kept as
                                    ' chiffre2d so it can later be paired with this piece's
                                    ' chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle48_4.Top = ctrl.Top
                                    triangle48_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so the neighbour
                                    ' scans that follow, and later releases on other pieces, treat
                                    ' it as fixed.
                                    triangle48_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' The second-neighbour scan only makes sense once the piece sits exactly on the grid. It
        ' therefore uses exact equality rather than the plus or minus 10 window, and runs only
        ' when attempt one docked.
        If trg1 = 1 Then
            'triangle2
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For the piece on the right, the key ends in "g" because that
                                ' piece's g side faces this piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This finds a fixed piece exactly 30 pixels to the right on the
                                ' same row. For the snapped position Left 130, Top 200, that is a
                                ' piece at Left 160, Top 200.
                                If triangle48_4.Left + 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                    ' Colour codes 1 through 4 are all accepted on this side. Any
                                    ' other code undoes the dock: the piece returns to
                                    ' triangle48_1, is re-enabled, and no window opens.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g number is stored as chiffre3g. trd1
                                        ' then makes the window fill its second operand pair with
                                        ' chiffre3g against chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' The third-neighbour scan also needs the exact snapped position from attempt one.
        If trg1 = 1 Then
            'triangle3
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' This finds a fixed piece whose Top is exactly 53 pixels higher
                                ' in the same column. For a piece at Top 200, Left 130, that is a
                                ' piece at Top 147, Left 130, and its b side faces this piece's h
                                ' side.
                                If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                    ' Only codes 1 and 4 are accepted on the upper piece's b side.
                                    ' Any other code undoes the dock the same way as the other
                                    ' rejections.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b later pairs with chiffre1h in the window's
                                        ' third operand pair.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        'triangle4
        For h = 1 To 61
            ' The overlap check walks the even-numbered names triangleN_2, triangleN_4 and
            ' triangleN_6. It runs whether or not attempt one docked, so a piece that did not snap
            ' is also checked at its current position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from counting as overlapping itself,
                            ' since triangle48_4 is one of the names generated here and is
                            ' disabled after docking.
                            If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                ' On an exact overlap the piece is re-enabled and returned to
                                ' triangle48_1's position. Exit Sub then leaves before any window
                                ' is opened or the counter is changed.
                                triangle48_4.Enabled = True
                                triangle48_4.Top = triangle48_1.Top
                                triangle48_4.Left = triangle48_1.Left
                                triangle48_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' The calculation window is only built after all three neighbour scans and the overlap
        ' check have passed without an Exit Sub.
        If trg1 = 1 Then
            fen_cal1 = New calculseul
            fen_cal1.Show()
            ' Timer2 and valide are only switched on when a window opens. The same two lines
            ' appear in each of the three success blocks.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the arithmetic sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". A
            ' value outside 1 to 4 leaves the first operand pair unwritten.
            If operation = 1 Then
                fen_cal1.chiffre1.Text = CStr(chiffre2d)
                fen_cal1.chiffre2.Text = CStr(chiffre1g)
                fen_cal1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    fen_cal1.chiffre1.Text = CStr(chiffre2d)
                    fen_cal1.chiffre2.Text = CStr(chiffre1g)
                Else
                    fen_cal1.chiffre1.Text = CStr(chiffre1g)
                    fen_cal1.chiffre2.Text = CStr(chiffre2d)
                End If
                fen_cal1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) can only be 1 or 2, because Rnd returns at least 0 and less
                ' than 1. This picks the operand order for multiplication at random, and Randomize
                ' reseeds the generator before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fen_cal1.chiffre1.Text = CStr(chiffre2d)
                    fen_cal1.chiffre2.Text = CStr(chiffre1g)
                Else
                    fen_cal1.chiffre1.Text = CStr(chiffre1g)
                    fen_cal1.chiffre2.Text = CStr(chiffre2d)
                End If
                fen_cal1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fen_cal1.chiffre1.Text = CStr(chiffre2d)
                    fen_cal1.chiffre2.Text = CStr(chiffre1g)
                Else
                    fen_cal1.chiffre1.Text = CStr(chiffre1g)
                    fen_cal1.chiffre2.Text = CStr(chiffre2d)
                End If
                fen_cal1.signe1.Text = ":"
            End If
            ' The second operand pair is only filled when a right-hand neighbour was found, and it
            ' uses the same four operation rules with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    fen_cal1.chiffre3.Text = CStr(chiffre3g)
                    fen_cal1.chiffre4.Text = CStr(chiffre1d)
                    fen_cal1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fen_cal1.chiffre3.Text = CStr(chiffre3g)
                        fen_cal1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        fen_cal1.chiffre3.Text = CStr(chiffre1d)
                        fen_cal1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    fen_cal1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fen_cal1.chiffre3.Text = CStr(chiffre3g)
                        fen_cal1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        fen_cal1.chiffre3.Text = CStr(chiffre1d)
                        fen_cal1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    fen_cal1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fen_cal1.chiffre3.Text = CStr(chiffre3g)
                        fen_cal1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        fen_cal1.chiffre3.Text = CStr(chiffre1d)
                        fen_cal1.chiffre4.Text = CStr(chiffre3g)
                    End If
                    fen_cal1.signe2.Text = ":"
                End If
            End If
            ' The third operand pair is filled from the upper neighbour, chiffre4b against
            ' chiffre1h, under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    fen_cal1.chiffre5.Text = CStr(chiffre4b)
                    fen_cal1.chiffre6.Text = CStr(chiffre1h)
                    fen_cal1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fen_cal1.chiffre5.Text = CStr(chiffre4b)
                        fen_cal1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        fen_cal1.chiffre5.Text = CStr(chiffre1h)
                        fen_cal1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    fen_cal1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fen_cal1.chiffre5.Text = CStr(chiffre4b)
                        fen_cal1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        fen_cal1.chiffre5.Text = CStr(chiffre1h)
                        fen_cal1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    fen_cal1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fen_cal1.chiffre5.Text = CStr(chiffre4b)
                        fen_cal1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        fen_cal1.chiffre5.Text = CStr(chiffre1h)
                        fen_cal1.chiffre6.Text = CStr(chiffre4b)
                    End If
                    fen_cal1.signe3.Text = ":"
                End If
            End If
            ' Pairs with no neighbour are shown as "/" and their result box is disabled, so only
            ' the pairs that really touch can be answered.
            If trd1 = 0 Then
                fen_cal1.chiffre3.Text = "/"
                fen_cal1.chiffre4.Text = "/"
                fen_cal1.resultat2.Text = "/"
                fen_cal1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                fen_cal1.chiffre5.Text = "/"
                fen_cal1.chiffre6.Text = "/"
                fen_cal1.resultat3.Text = "/"
                fen_cal1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra pair exists. If either one exists,
            ' total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                fen_cal1.total.Text = "/"
                fen_cal1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into two more
            ' controls for every pair that exists. The first two are always written, and the
            ' others only when trd1 or trh1 is 1.
            If chiffremultiple = 1 Then
                fen_cal1.m1.Text = nombrechiffre & " x"
                fen_cal1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fen_cal1.m3.Text = nombrechiffre & " x"
                    fen_cal1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fen_cal1.m5.Text = nombrechiffre & " x"
                    fen_cal1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt two runs only when attempt one found no anchor. It tries to dock the piece 30
        ' pixels to the left of a fixed piece, so this piece's d side faces the anchor's g side.
        If trg1 = 0 Then
            'triangle
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's side key ends in "g" because the anchor sits to the
                                ' right of this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: the anchor is at Left 100, Top 200 and the piece is at
                                ' Left 65, Top 208. The target Left is 70, and the differences -5
                                ' and 8 fit the plus or minus 10 window, so the piece snaps to
                                ' Left 70, Top 200.
                                If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left - 30) <= 10 And triangle48_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any colour code from 1 to 4 on the anchor's g side is
                                    ' accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in the first operand
                                        ' pair of the window for this attempt.
                                        chiffre2g = chiffreg
                                        triangle48_4.Top = ctrl.Top
                                        triangle48_4.Left = ctrl.Left - 30
                                        triangle48_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt's success. No
                                        ' other line in this handler sets or resets it.
                                        gauche = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' With the piece docked to the left of its anchor, the extra neighbour is looked for
            ' on the piece's own left side.
            If trg2 = 1 Then
                'triangle2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This finds a fixed piece exactly 30 pixels further left on
                                    ' the same row, whose d side faces this piece's g side. Only
                                    ' codes 3 and 4 are accepted there.
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second
                                            ' operand pair.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            ' The upper-neighbour check is the same as in attempt one: exactly 53 pixels higher in
            ' the same column, b side codes 1 or 4, number stored in chiffre4b.
            If trg2 = 1 Then
                'triangle3
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'triangle4
            For h = 1 To 61
                ' Same even-numbered overlap check as in attempt one, applied to the position
                ' reached by attempt two.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The window for attempt two uses the same operation rules. The first pair is
            ' chiffre2g with chiffre1d, the second is chiffre3d with chiffre1g, and the third is
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                fen_cal2 = New calculseul
                fen_cal2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fen_cal2.chiffre1.Text = CStr(chiffre2g)
                    fen_cal2.chiffre2.Text = CStr(chiffre1d)
                    fen_cal2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g = 9 and chiffre1d = 2 show 9 - 2. With
                    ' chiffre2g = 1, the order flips to 2 - 1.
                    If chiffre2g > chiffre1d Then
                        fen_cal2.chiffre1.Text = CStr(chiffre2g)
                        fen_cal2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        fen_cal2.chiffre1.Text = CStr(chiffre1d)
                        fen_cal2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    fen_cal2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fen_cal2.chiffre1.Text = CStr(chiffre2g)
                        fen_cal2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        fen_cal2.chiffre1.Text = CStr(chiffre1d)
                        fen_cal2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    fen_cal2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fen_cal2.chiffre1.Text = CStr(chiffre2g)
                        fen_cal2.chiffre2.Text = CStr(chiffre1d)
                    Else
                        fen_cal2.chiffre1.Text = CStr(chiffre1d)
                        fen_cal2.chiffre2.Text = CStr(chiffre2g)
                    End If
                    fen_cal2.signe1.Text = ":"
                End If
                ' The second pair exists only if a piece was found 30 pixels further left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fen_cal2.chiffre3.Text = CStr(chiffre3d)
                        fen_cal2.chiffre4.Text = CStr(chiffre1g)
                        fen_cal2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fen_cal2.chiffre3.Text = CStr(chiffre3d)
                            fen_cal2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal2.chiffre3.Text = CStr(chiffre1g)
                            fen_cal2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fen_cal2.chiffre3.Text = CStr(chiffre3d)
                            fen_cal2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal2.chiffre3.Text = CStr(chiffre1g)
                            fen_cal2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fen_cal2.chiffre3.Text = CStr(chiffre3d)
                            fen_cal2.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal2.chiffre3.Text = CStr(chiffre1g)
                            fen_cal2.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal2.signe2.Text = ":"
                    End If
                End If
                ' The third pair exists only if a piece was found 53 pixels above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fen_cal2.chiffre5.Text = CStr(chiffre4b)
                        fen_cal2.chiffre6.Text = CStr(chiffre1h)
                        fen_cal2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fen_cal2.chiffre5.Text = CStr(chiffre4b)
                            fen_cal2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            fen_cal2.chiffre5.Text = CStr(chiffre1h)
                            fen_cal2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        fen_cal2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fen_cal2.chiffre5.Text = CStr(chiffre4b)
                            fen_cal2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            fen_cal2.chiffre5.Text = CStr(chiffre1h)
                            fen_cal2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        fen_cal2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fen_cal2.chiffre5.Text = CStr(chiffre4b)
                            fen_cal2.chiffre6.Text = CStr(chiffre1h)
                        Else
                            fen_cal2.chiffre5.Text = CStr(chiffre1h)
                            fen_cal2.chiffre6.Text = CStr(chiffre4b)
                        End If
                        fen_cal2.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs get "/" and a disabled result box, as in attempt one's window.
                If trd2 = 0 Then
                    fen_cal2.chiffre3.Text = "/"
                    fen_cal2.chiffre4.Text = "/"
                    fen_cal2.resultat2.Text = "/"
                    fen_cal2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    fen_cal2.chiffre5.Text = "/"
                    fen_cal2.chiffre6.Text = "/"
                    fen_cal2.resultat3.Text = "/"
                    fen_cal2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fen_cal2.total.Text = "/"
                    fen_cal2.total.Enabled = False
                End If

                ' Multiplier texts are written only for pairs that exist in this window.
                If chiffremultiple = 1 Then
                    fen_cal2.m1.Text = nombrechiffre & " x"
                    fen_cal2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fen_cal2.m3.Text = nombrechiffre & " x"
                        fen_cal2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fen_cal2.m5.Text = nombrechiffre & " x"
                        fen_cal2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt three runs only when neither side attempt docked. It tries to place the piece
        ' directly under a fixed piece, so the piece's h side faces the anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' Attempt three uses the same anchor filter as the others: disabled
                            ' pieces only, and only while the piece is above the socle1 limit.
                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical target is 53 pixels below the anchor. Example: the
                                ' anchor is at Top 200, Left 100 and the piece is at Top 250, Left
                                ' 104. Then 250 - 200 - 53 = -3 and 104 - 100 = 4, both inside
                                ' plus or minus 10, so the piece snaps to Top 253, Left 100.
                                If triangle48_4.Top - ctrl.Top - 53 <= 10 And triangle48_4.Top - ctrl.Top - 53 >= -10 And (triangle48_4.Left - ctrl.Left <= 10 And triangle48_4.Left - ctrl.Left >= -10) Then
                                    ' Only codes 1 and 4 on the anchor's b side are accepted. Any
                                    ' other code returns the piece to triangle48_1 and ends the
                                    ' handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b pairs with chiffre1h in the first operand pair
                                        ' for this attempt.
                                        chiffre2b = chiffreb
                                        triangle48_4.Top = ctrl.Top + 53
                                        triangle48_4.Left = ctrl.Left
                                        triangle48_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' Once the piece sits under its anchor, the side neighbours are looked for on both
            ' sides of the piece's new row.
            If trg3 = 1 Then
                'triangle2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must be exactly 30 pixels to the left on
                                    ' the same row, with code 3 or 4 on its d side. Its number
                                    ' pairs with chiffre1g.
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If


            'triangle3
            If trg3 = 1 Then
                ' The right-hand neighbour check is placed under the triangle3 scan here. Its
                ' result still goes into trh3 and therefore into the window's third pair.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must be exactly 30 pixels to the right
                                    ' on the same row. Any code from 1 to 4 on its g side is
                                    ' accepted.
                                    If triangle48_4.Left + 30 = ctrl3.Left And triangle48_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g pairs with chiffre1d in the third operand
                                            ' pair.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            'triangle4
            For h = 1 To 61
                ' Same even-numbered overlap check, at the position reached by attempt three.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then
                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The window for attempt three pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d, using the same operation rules.
            If trg3 = 1 Then
                fen_cal3 = New calculseul
                fen_cal3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fen_cal3.chiffre1.Text = CStr(chiffre2b)
                    fen_cal3.chiffre2.Text = CStr(chiffre1h)
                    fen_cal3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fen_cal3.chiffre1.Text = CStr(chiffre2b)
                        fen_cal3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        fen_cal3.chiffre1.Text = CStr(chiffre1h)
                        fen_cal3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    fen_cal3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same two-way random draw as in the other windows, so the order
                    ' of the two factors can differ between releases.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fen_cal3.chiffre1.Text = CStr(chiffre2b)
                        fen_cal3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        fen_cal3.chiffre1.Text = CStr(chiffre1h)
                        fen_cal3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    fen_cal3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fen_cal3.chiffre1.Text = CStr(chiffre2b)
                        fen_cal3.chiffre2.Text = CStr(chiffre1h)
                    Else
                        fen_cal3.chiffre1.Text = CStr(chiffre1h)
                        fen_cal3.chiffre2.Text = CStr(chiffre2b)
                    End If
                    fen_cal3.signe1.Text = ":"
                End If

                ' The second pair exists only when a left neighbour was found in attempt three.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fen_cal3.chiffre3.Text = CStr(chiffre3d)
                        fen_cal3.chiffre4.Text = CStr(chiffre1g)
                        fen_cal3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fen_cal3.chiffre3.Text = CStr(chiffre3d)
                            fen_cal3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal3.chiffre3.Text = CStr(chiffre1g)
                            fen_cal3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fen_cal3.chiffre3.Text = CStr(chiffre3d)
                            fen_cal3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal3.chiffre3.Text = CStr(chiffre1g)
                            fen_cal3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fen_cal3.chiffre3.Text = CStr(chiffre3d)
                            fen_cal3.chiffre4.Text = CStr(chiffre1g)
                        Else
                            fen_cal3.chiffre3.Text = CStr(chiffre1g)
                            fen_cal3.chiffre4.Text = CStr(chiffre3d)
                        End If
                        fen_cal3.signe2.Text = ":"
                    End If
                End If
                ' The third pair exists only when a right neighbour was found in attempt three.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fen_cal3.chiffre5.Text = CStr(chiffre4g)
                        fen_cal3.chiffre6.Text = CStr(chiffre1d)
                        fen_cal3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fen_cal3.chiffre5.Text = CStr(chiffre4g)
                            fen_cal3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            fen_cal3.chiffre5.Text = CStr(chiffre1d)
                            fen_cal3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        fen_cal3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fen_cal3.chiffre5.Text = CStr(chiffre4g)
                            fen_cal3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            fen_cal3.chiffre5.Text = CStr(chiffre1d)
                            fen_cal3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        fen_cal3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fen_cal3.chiffre5.Text = CStr(chiffre4g)
                            fen_cal3.chiffre6.Text = CStr(chiffre1d)
                        Else
                            fen_cal3.chiffre5.Text = CStr(chiffre1d)
                            fen_cal3.chiffre6.Text = CStr(chiffre4g)
                        End If
                        fen_cal3.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs in attempt three's window are filled with "/" and disabled, as in
                ' the other two windows.
                If trd3 = 0 Then
                    fen_cal3.chiffre3.Text = "/"
                    fen_cal3.chiffre4.Text = "/"
                    fen_cal3.resultat2.Text = "/"
                    fen_cal3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    fen_cal3.chiffre5.Text = "/"
                    fen_cal3.chiffre6.Text = "/"
                    fen_cal3.resultat3.Text = "/"
                    fen_cal3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fen_cal3.total.Text = "/"
                    fen_cal3.total.Enabled = False
                End If

                ' Multiplier texts for attempt three follow the same rule: always the first two,
                ' the rest only for pairs that exist.
                If chiffremultiple = 1 Then
                    fen_cal3.m1.Text = nombrechiffre & " x"
                    fen_cal3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fen_cal3.m3.Text = nombrechiffre & " x"
                        fen_cal3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fen_cal3.m5.Text = nombrechiffre & " x"
                        fen_cal3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor was found in any attempt, so the piece goes back to triangle48_1's position.
        ' It is still enabled, because only a successful anchor match disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_4.Top = triangle48_1.Top
            triangle48_4.Left = triangle48_1.Left
        End If

        ' The counter only grows after a completed dock, because every rejection and overlap above
        ' leaves with Exit Sub before this point. The shared compteurtriangle value is then shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
