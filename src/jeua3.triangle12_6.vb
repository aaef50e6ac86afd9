' Handles the release of the draggable tile triangle12_6 on Panel1 and decides whether it snaps
' beside a tile that is already placed. Three placements are tried in turn: to the right of an
' anchor tile, to its left, then below it. Each later try runs only when the earlier ones found no
' anchor. After a snap, the handler looks for further placed neighbours, checks side colours
' through couleur_triangle and side numbers through chiffrage (both via form-level fields), and
' rejects any overlap with a placed even-suffixed tile. A successful placement opens a calculseul
' form with one exercise row per touching side, then increments the placed-tile counter.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle12_6. Only one of the three placement attempts can
    ''' succeed, because the second runs only when trg1 is 0 and the third only when trg1 and trg2
    ''' are both 0. Every rejection path returns the tile to triangle12_1's current position and
    ''' leaves with Exit Sub. A rejection therefore never opens an exercise form and never touches
    ''' the counter. Any button other than 1 or 2 skips the drag reset below but still goes through
    ''' the placement logic.
    ''' </summary>
    Private Sub triangle12_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_6.MouseUpEvent
        ' At most one of these three forms is created per release, since the three placement
        ' attempts exclude one another.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' Button 2 is the right button. It hides this tile and shows triangle12_1 on top, and the
        ' handler leaves here, so the placement checks below do not run for triangle12_6.
        If e.button = 2 Then 'click droit
            triangle12_6.Visible = False
            triangle12_1.Visible = True
            triangle12_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button. Clearing _mouseDown ends the drag state that the form-level
        ' move handling keeps for this tile.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags must start at 0 on every release, because they are form-level and the earlier
        ' checks read them. The number suffix names the attempt: 1 means the tile is right of its
        ' anchor, 2 left of it, 3 below it. trg marks that the anchor was found. trd and trh mark
        ' the extra neighbours used for the second and third exercise rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own side values: left side 1, right side 9, top side 3. Each one
        ' becomes the second operand paired with the value of the neighbour side it touches. The
        ' left side is paired when the tile sits right of something, the right side when it sits
        ' left of something, and the top side when it sits below something.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3
        ' First attempt: look for a placed tile whose right side this tile can attach to. Only
        ' names ending in _1, _3 or _5 are scanned, for rows 1 to 61. A name that matches no
        ' control on Panel1 is simply never found by the inner loop.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a tile when it snaps, and only disabled tiles are
                        ' treated as placed anchors. The height guard requires the tile's Top to
                        ' be more than one tile height (triangle1_1.Height) above socle1's Top. A
                        ' tile dropped lower than that finds no anchor and ends up sent back at
                        ' the end of the handler.
                        If ctrl.Enabled = False And triangle12_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" is eight characters long, so Mid$ from position 9 keeps
                            ' the row_column part. For example, "triangle12_3" gives "12_3", and
                            ' couleur1 becomes "coul12_3d", the d side of that tile. A length of
                            ' 12 is more than these names ever leave, so the rest of the name is
                            ' always taken.
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 and the result is read back
                            ' from couleur. It is called for every placed odd tile, even though
                            ' couleur is only used when the proximity test below passes.
                            couleur_triangle()
                            ' This is a snap window of ±10 pixels around the spot 30 pixels right
                            ' of the anchor, at the same height. Example: anchor at Left 200, Top
                            ' 100, tile dropped at Left 236, Top 95. The horizontal offset is 236
                            ' − 230 = 6 and the vertical offset is −5, so both pass.
                            If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left + 30) <= 10 And triangle12_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side accepts this tile only when its colour code
                                ' is 1 or 4. Code 4 is also accepted on every other side tested in
                                ' this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is driven by the name in chiffre. The value used
                                    ' for the exercise is then taken from chiffred and kept in
                                    ' chiffre2d, because chiffred is overwritten by the next
                                    ' chiffrage call.
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the grid spot, which is what
                                    ' lets the neighbour tests below use exact equality. In the
                                    ' example it moves to Left 230, Top 100.
                                    triangle12_6.Top = ctrl.Top
                                    triangle12_6.Left = ctrl.Left + 30
                                    triangle12_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor rejects the drop: the tile
                                    ' goes back to triangle12_1's spot and the handler ends
                                    ' without an exercise.
                                    triangle12_6.Top = Me.triangle12_1.Top
                                    triangle12_6.Left = Me.triangle12_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Looks for a placed tile directly to the right, whose g side would touch this tile's
        ' right side. The comparison is exact because the tile has just been snapped. With the
        ' tile at Left 230, Top 100, the neighbour must be at Left 260, Top 100.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle12_6.Left + 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                    ' The g side accepts colour codes 2 or 4. A match records the
                                    ' neighbour's number in chiffre3g for the second exercise row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap. Enabled goes back to True
                                        ' because the tile was disabled at the snap, and a
                                        ' disabled tile would otherwise still count as placed for
                                        ' later checks.
                                        triangle12_6.Top = Me.triangle12_1.Top
                                        triangle12_6.Left = Me.triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed tile directly above, 53 pixels higher and at the same Left, whose b
        ' side would touch this tile's top side. With the tile at Top 100, that neighbour must be
        ' at Top 47. The b side accepts colour codes 3 or 4, and the match feeds the third
        ' exercise row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle12_6.Top = Me.triangle12_1.Top
                                        triangle12_6.Left = Me.triangle12_1.Left
                                        triangle12_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against placed tiles whose names end in _2, _4 or _6. It runs whether or
        ' not the first attempt snapped. A tile with exactly the same Top and Left sends this tile
        ' back and ends the handler. triangle12_6 itself is excluded by name because, once
        ' disabled after a snap, it would always match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                triangle12_6.Enabled = True
                                Me.triangle12_6.Top = Me.triangle12_1.Top
                                Me.triangle12_6.Left = Me.triangle12_1.Left
                                triangle12_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the non-modal exercise form. Row 1 pairs the anchor's d value (chiffre2d) with
        ' this tile's left value. Rows 2 and 3 are added only for the neighbours that were found.
        ' If operation is not 1 to 4, no operands or signs are written.
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show()
            ' For addition, the neighbour's value always comes first and this tile's value second.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction, the operand that compares greater is placed first, so the
                    ' expected answer is not negative. Example: chiffre2d 7 against chiffre1g 1
                    ' gives 7 − 1. When the two are equal, chiffre1g goes first, which gives the
                    ' same numbers.
                    If chiffre2d > chiffre1g Then
                        calc.chiffre1.Text = chiffre2d
                        calc.chiffre2.Text = chiffre1g
                    Else
                        calc.chiffre1.Text = chiffre1g
                        calc.chiffre2.Text = chiffre2d
                    End If
                    calc.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with
                        ' equal chance. Randomize reseeds from the system timer before each draw.
                        ' The result only decides which factor is shown first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre1.Text = chiffre2d
                            calc.chiffre2.Text = chiffre1g
                        Else
                            calc.chiffre1.Text = chiffre1g
                            calc.chiffre2.Text = chiffre2d
                        End If
                        calc.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division puts the operand that compares greater first, the same way
                            ' subtraction does. Example: 9 against 3 gives 9 : 3.
                            If chiffre2d > chiffre1g Then
                                calc.chiffre1.Text = chiffre2d
                                calc.chiffre2.Text = chiffre1g
                            Else
                                calc.chiffre1.Text = chiffre1g
                                calc.chiffre2.Text = chiffre2d
                            End If
                            calc.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right-hand neighbour's g value (chiffre3g) with this tile's right
            ' value chiffre1d, using the same operand-order rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calc.chiffre3.Text = chiffre3g
                            calc.chiffre4.Text = chiffre1d
                        Else
                            calc.chiffre3.Text = chiffre1d
                            calc.chiffre4.Text = chiffre3g
                        End If
                        calc.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre3.Text = chiffre3g
                                calc.chiffre4.Text = chiffre1d
                            Else
                                calc.chiffre3.Text = chiffre1d
                                calc.chiffre4.Text = chiffre3g
                            End If
                            calc.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value (chiffre4b) with this tile's top value
            ' chiffre1h, again with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc.chiffre5.Text = chiffre4b
                                calc.chiffre6.Text = chiffre1h
                            Else
                                calc.chiffre5.Text = chiffre1h
                                calc.chiffre6.Text = chiffre4b
                            End If
                            calc.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calc.chiffre5.Text = chiffre4b
                                    calc.chiffre6.Text = chiffre1h
                                Else
                                    calc.chiffre5.Text = chiffre1h
                                    calc.chiffre6.Text = chiffre4b
                                End If
                                calc.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour is filled with "/" placeholders, and its result field is
            ' disabled so nothing can be typed there.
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
            ' The total field is disabled only when both extra rows are missing, that is, when
            ' there is a single exercise. With at least one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' Labels m1 and m2 are always set, m3 and m4 only for an existing row 2, and m5 and m6
            ' only for an existing row 3.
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
        ' Second attempt, reached only when no anchor accepted the tile on its right. It mirrors
        ' the first attempt with the tile 30 pixels left of the anchor, touching the anchor's g
        ' side, which accepts colour codes 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is ±10 pixels around the anchor's Left minus 30.
                                ' Example: anchor at Left 200, Top 100, tile dropped at Left 165,
                                ' Top 104. The horizontal offset is 165 − 170 = −5 and the
                                ' vertical offset is 4, so the tile snaps to Left 170, Top 100.
                                If triangle12_6.Top - ctrl.Top <= 10 And triangle12_6.Top - ctrl.Top >= -10 And triangle12_6.Left - (ctrl.Left - 30) <= 10 And triangle12_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_6.Top = ctrl.Top
                                        triangle12_6.Left = ctrl.Left - 30
                                        triangle12_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle12_6.Top = Me.triangle12_1.Top
                                        triangle12_6.Left = Me.triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed tile exactly 30 pixels further left at the same Top, whose d side
            ' (codes 1 or 4) touches this tile's left side. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle12_6.Top = Me.triangle12_1.Top
                                            triangle12_6.Left = Me.triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed tile 53 pixels above, as in the first attempt. It reuses
            ' chiffre4b, which cannot clash because only one attempt runs per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle12_6.Top - 53 = ctrl3.Top And triangle12_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle12_6.Top = Me.triangle12_1.Top
                                            triangle12_6.Left = Me.triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt. It also runs when this attempt did
            ' not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    Me.triangle12_6.Top = Me.triangle12_1.Top
                                    Me.triangle12_6.Left = Me.triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 now pairs the anchor's g value (chiffre2g) with this tile's right value
            ' chiffre1d, because the tile sits on the anchor's left. The operand-order rules are
            ' the same as in the first form.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calc2.chiffre1.Text = chiffre2g
                            calc2.chiffre2.Text = chiffre1d
                        Else
                            calc2.chiffre1.Text = chiffre1d
                            calc2.chiffre2.Text = chiffre2g
                        End If
                        calc2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc2.chiffre1.Text = chiffre2g
                                calc2.chiffre2.Text = chiffre1d
                            Else
                                calc2.chiffre1.Text = chiffre1d
                                calc2.chiffre2.Text = chiffre2g
                            End If
                            calc2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calc2.chiffre1.Text = chiffre2g
                                    calc2.chiffre2.Text = chiffre1d
                                Else
                                    calc2.chiffre1.Text = chiffre1d
                                    calc2.chiffre2.Text = chiffre2g
                                End If
                                calc2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d value (chiffre3d) with this tile's left value
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc2.chiffre3.Text = chiffre3d
                                calc2.chiffre4.Text = chiffre1g
                            Else
                                calc2.chiffre3.Text = chiffre1g
                                calc2.chiffre4.Text = chiffre3d
                            End If
                            calc2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc2.chiffre3.Text = chiffre3d
                                    calc2.chiffre4.Text = chiffre1g
                                Else
                                    calc2.chiffre3.Text = chiffre1g
                                    calc2.chiffre4.Text = chiffre3d
                                End If
                                calc2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 pairs the upper neighbour's b value with this tile's top value chiffre1h,
                ' exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calc2.chiffre5.Text = chiffre4b
                                calc2.chiffre6.Text = chiffre1h
                            Else
                                calc2.chiffre5.Text = chiffre1h
                                calc2.chiffre6.Text = chiffre4b
                            End If
                            calc2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc2.chiffre5.Text = chiffre4b
                                    calc2.chiffre6.Text = chiffre1h
                                Else
                                    calc2.chiffre5.Text = chiffre1h
                                    calc2.chiffre6.Text = chiffre4b
                                End If
                                calc2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calc2.chiffre5.Text = chiffre4b
                                        calc2.chiffre6.Text = chiffre1h
                                    Else
                                        calc2.chiffre5.Text = chiffre1h
                                        calc2.chiffre6.Text = chiffre4b
                                    End If
                                    calc2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are handled the same way as in the first form: "/" placeholders and
                ' disabled result fields.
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
        ' Third attempt, reached only when neither side attachment found an anchor. The tile is
        ' tested against the spot 53 pixels below an anchor, touching the anchor's b side, which
        ' accepts colour codes 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle12_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 pixels around the anchor's Top plus 53, at the
                                ' same Left. Example: anchor at Top 100, Left 200, tile dropped at
                                ' Top 150, Left 206. The vertical offset is 150 − 100 − 53 = −3
                                ' and the horizontal offset is 6, so the tile snaps to Top 153,
                                ' Left 200.
                                If triangle12_6.Top - ctrl.Top - 53 <= 10 And triangle12_6.Top - ctrl.Top - 53 >= -10 And triangle12_6.Left - ctrl.Left <= 10 And triangle12_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle12_6.Top = ctrl.Top + 53
                                        triangle12_6.Left = ctrl.Left
                                        triangle12_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle12_6.Top = Me.triangle12_1.Top
                                        triangle12_6.Left = Me.triangle12_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed tile 30 pixels to the left at the same Top, whose d side (codes 1
            ' or 4) touches this tile's left side. Its value goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle12_6.Left - 30 = ctrl2.Left And triangle12_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle12_6.Top = Me.triangle12_1.Top
                                            triangle12_6.Left = Me.triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed tile 30 pixels to the right at the same Top, whose g side (codes
            ' 2 or 4) touches this tile's right side. In this attempt trh3 and row 3 stand for
            ' that right-hand neighbour, not for a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_6.Left + 30 = ctrl3.Left And triangle12_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle12_6.Top = Me.triangle12_1.Top
                                            triangle12_6.Left = Me.triangle12_1.Left
                                            triangle12_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle12_6.Top = ctrl4.Top And triangle12_6.Left = ctrl4.Left And ctrl4.Name <> "triangle12_6" Then
                                    triangle12_6.Enabled = True
                                    Me.triangle12_6.Top = Me.triangle12_1.Top
                                    Me.triangle12_6.Left = Me.triangle12_1.Left
                                    triangle12_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's b value (chiffre2b) with this tile's top value chiffre1h,
            ' because the tile hangs below the anchor.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calc3.chiffre1.Text = chiffre2b
                            calc3.chiffre2.Text = chiffre1h
                        Else
                            calc3.chiffre1.Text = chiffre1h
                            calc3.chiffre2.Text = chiffre2b
                        End If
                        calc3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                calc3.chiffre1.Text = chiffre2b
                                calc3.chiffre2.Text = chiffre1h
                            Else
                                calc3.chiffre1.Text = chiffre1h
                                calc3.chiffre2.Text = chiffre2b
                            End If
                            calc3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calc3.chiffre1.Text = chiffre2b
                                    calc3.chiffre2.Text = chiffre1h
                                Else
                                    calc3.chiffre1.Text = chiffre1h
                                    calc3.chiffre2.Text = chiffre2b
                                End If
                                calc3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d value with this tile's left value chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calc3.chiffre3.Text = chiffre3d
                                calc3.chiffre4.Text = chiffre1g
                            Else
                                calc3.chiffre3.Text = chiffre1g
                                calc3.chiffre4.Text = chiffre3d
                            End If
                            calc3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc3.chiffre3.Text = chiffre3d
                                    calc3.chiffre4.Text = chiffre1g
                                Else
                                    calc3.chiffre3.Text = chiffre1g
                                    calc3.chiffre4.Text = chiffre3d
                                End If
                                calc3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's g value (chiffre4g) with this tile's right
                ' value chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calc3.chiffre5.Text = chiffre4g
                                calc3.chiffre6.Text = chiffre1d
                            Else
                                calc3.chiffre5.Text = chiffre1d
                                calc3.chiffre6.Text = chiffre4g
                            End If
                            calc3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    calc3.chiffre5.Text = chiffre4g
                                    calc3.chiffre6.Text = chiffre1d
                                Else
                                    calc3.chiffre5.Text = chiffre1d
                                    calc3.chiffre6.Text = chiffre4g
                                End If
                                calc3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calc3.chiffre5.Text = chiffre4g
                                        calc3.chiffre6.Text = chiffre1d
                                    Else
                                        calc3.chiffre5.Text = chiffre1d
                                        calc3.chiffre6.Text = chiffre4g
                                    End If
                                    calc3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows again get "/" placeholders and disabled result fields.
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
        ' No anchor accepted the tile in any attempt, so it returns to triangle12_1's position. It
        ' stays enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle12_6.Top = Me.triangle12_1.Top
            triangle12_6.Left = Me.triangle12_1.Left
        End If
        ' Reached only after a snap that passed every neighbour and overlap check, since each
        ' rejection leaves earlier with Exit Sub. The counter therefore rises by exactly one per
        ' accepted placement, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
