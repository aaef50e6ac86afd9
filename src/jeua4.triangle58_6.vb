' Handles the release of the draggable tile triangle58_6 on Panel1 and tries to lock it against a
' tile already placed there. A right click swaps the tile for triangle58_1. Any other button runs
' up to three placement attempts in a fixed order: to the right of a placed tile, then to its
' left, then below it. Each attempt may also check up to two more neighbours, and it stops early
' if a colour code is rejected or the tile would cover an even-numbered placed tile. A successful
' placement opens a calculseul window filled with one to three operand pairs and bumps the shared
' counter; couleur1/couleur, chiffre/chiffre?, operation, chiffremultiple and nombrechiffre are
' fields shared with couleur_triangle, chiffrage and the rest of the form.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every early Exit Sub below puts the tile back on triangle58_1's position and skips both the
    ''' result window and the counter increment. Only a run that reaches the end after a snap counts
    ''' as a placement. The trg1, trg2 and trg3 flags record which of the three attempts succeeded.
    ''' The trd and trh flags record whether a second or third equation was found around the snapped
    ''' tile.
    ''' </summary>
    Private Sub triangle58_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_6.MouseUpEvent
        ' A right click swaps this tile for triangle58_1. The handler leaves here, so the snapping
        ' below does not run for triangle58_6.
        If e.button = 2 Then
            triangle58_6.Visible = False
            triangle58_1.Visible = True
            triangle58_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any other button that is not the
        ' right one still runs the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are fields, so they are cleared on every release; otherwise a previous
        ' drop's matches would leak into this one's result window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own operands, one per side. An attempt to the right of a tile
        ' pairs the neighbour's value with chiffre1g. An attempt to the left pairs it with
        ' chiffre1d. An attempt below pairs it with chiffre1h.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 8


        ' First attempt: places the tile to the right of a placed tile. The loop builds every
        ' odd-numbered name from triangle1_1 to triangle61_5 and looks it up by a linear search of
        ' Panel1.Controls. That is 183 names, each scanned against the full control list.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Disabled tiles are the ones already locked in place, so only they can be
                        ' partners. The Top test skips the attempt when the dropped tile is not
                        ' above socle1.Top minus one tile height.
                        If ctrl.Enabled = False And triangle58_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix. For example,
                            ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d". The
                            ' length of 12 simply takes the rest of the string.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' couleur1 is set first and couleur is tested right after this call,
                            ' so the key must be assigned before calling it.
                            couleur_triangle()
                            ' The tile must be within 10 pixels of the slot 30 pixels right of
                            ' ctrl on both axes. Example: with ctrl at Left 200, Top 100, a drop
                            ' at Left 237, Top 95 gives differences of 7 and -5. That matches, and
                            ' the tile snaps to Left 230, Top 100.
                            If triangle58_6.Top - ctrl.Top <= 10 And (triangle58_6.Top - ctrl.Top >= -10) And (triangle58_6.Left - (ctrl.Left + 30) <= 10 And (triangle58_6.Left - (ctrl.Left + 30) >= -10)) Then
                                ' For a "d" key every code from 1 to 4 is accepted. Any other
                                ' value puts the tile back and leaves the handler before the
                                ' counter or window are touched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    ' chiffred is read immediately after chiffrage. It is copied
                                    ' into chiffre2d because the next chiffrage call in the
                                    ' neighbour checks reuses the shared result fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact offsets is what lets the neighbour and
                                    ' overlap checks below use exact equality instead of a
                                    ' tolerance.
                                    triangle58_6.Top = ctrl.Top
                                    triangle58_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, the same state the scans
                                    ' here treat as a partner. If a later check rejects the drop,
                                    ' the tile must be re-enabled.
                                    triangle58_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' At this point the tile has not been disabled unless an
                                    ' earlier ctrl in the loop snapped it, so only the position is
                                    ' restored.
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the tile snapped, this checks for a placed tile exactly 30 pixels to its right on
        ' the same row. That tile's "g" key must give code 2 or 4 to form a second equation.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                ' Exact equality is used because any placed neighbour sits at a
                                ' snapped position. A tile that is off by even one pixel is
                                ' ignored rather than rejected.
                                If triangle58_6.Left + 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' has to enable it again or it would stay locked at its
                                        ' original spot.
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile exactly 53 pixels above with the same Left. Its "b" key must
        ' give code 3 or 4; that value becomes the third equation's operand chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        triangle58_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: an even-numbered placed tile sitting at exactly this tile's position
        ' means the drop would stack two tiles, so the tile is reset and enabled. This runs even
        ' when the first attempt did not snap.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle58_6 is itself an even-numbered name and is disabled after a
                            ' snap, so without the name test it would always collide with itself.
                            If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                triangle58_6.Enabled = True
                                triangle58_6.Top = triangle58_1.Top
                                triangle58_6.Left = triangle58_1.Left
                                triangle58_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A fresh calculseul window is created and shown for each successful placement. Its three
        ' rows are then filled: row one always, rows two and three only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim resultat1 As New calculseul
            resultat1.Show()
            ' operation picks the sign. Code 1 is "+" in the neighbour-first order, code 3 is "x"
            ' in a random order, and codes 2 and 4 put the larger operand first.
            If operation = 1 Then
                resultat1.chiffre1.Text = chiffre2d
                resultat1.chiffre2.Text = chiffre1g
                resultat1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value goes first so the subtraction cannot go negative. Example:
                ' chiffre2d = 3 and chiffre1g = 1 give "3 - 1". If they are equal, the Else branch
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock, and Int(2 * Rnd() + 1) yields 1 or 2, since
                ' Rnd is in [0, 1). This picks which operand of the product is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. For example, 8 and
                ' 2 become "8 : 2".
                If chiffre2d > chiffre1g Then
                    resultat1.chiffre1.Text = chiffre2d
                    resultat1.chiffre2.Text = chiffre1g
                Else
                    resultat1.chiffre1.Text = chiffre1g
                    resultat1.chiffre2.Text = chiffre2d
                End If
                resultat1.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d, using
            ' the same per-operation ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat1.chiffre3.Text = chiffre3g
                    resultat1.chiffre4.Text = chiffre1d
                    resultat1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If
                    resultat1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat1.chiffre3.Text = chiffre3g
                        resultat1.chiffre4.Text = chiffre1d
                    Else
                        resultat1.chiffre3.Text = chiffre1d
                        resultat1.chiffre4.Text = chiffre3g
                    End If

                    resultat1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat1.chiffre5.Text = chiffre4b
                    resultat1.chiffre6.Text = chiffre1h
                    resultat1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If
                    resultat1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat1.chiffre5.Text = chiffre4b
                        resultat1.chiffre6.Text = chiffre1h
                    Else
                        resultat1.chiffre5.Text = chiffre1h
                        resultat1.chiffre6.Text = chiffre4b
                    End If

                    resultat1.signe3.Text = ":"
                End If
            End If
            ' A missing second equation shows "/" in its operand boxes and disables its answer
            ' box, so only the rows that exist can be answered.
            If trd1 = 0 Then
                resultat1.chiffre3.Text = "/"
                resultat1.chiffre4.Text = "/"
                resultat1.resultat2.Text = "/"
                resultat1.resultat2.Enabled = False
            End If
            ' The same placeholder treatment applies to the third row when no tile was found
            ' above.
            If trh1 = 0 Then
                resultat1.chiffre5.Text = "/"
                resultat1.chiffre6.Text = "/"
                resultat1.resultat3.Text = "/"
                resultat1.resultat3.Enabled = False
            End If
            ' The total box is only disabled when both extra rows are missing. With a single
            ' equation there is nothing to sum.
            If trd1 = 0 And trh1 = 0 Then
                resultat1.total.Text = "/"
                resultat1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" prefix. The
            ' m3/m4 and m5/m6 labels are set only for rows that exist.
            If chiffremultiple = 1 Then
                resultat1.m1.Text = nombrechiffre & " x"
                resultat1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat1.m3.Text = nombrechiffre & " x"
                    resultat1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat1.m5.Text = nombrechiffre & " x"
                    resultat1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap: the tile is placed to the left
        ' of a placed tile. The partner's "g" key is used, and it must give code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of ctrl. Example: ctrl at Left
                                ' 200, Top 100 and a drop at Left 165, Top 108 give differences of
                                ' -5 and 8. That matches, and the tile snaps to Left 170, Top 100.
                                If triangle58_6.Top - ctrl.Top <= 10 And (triangle58_6.Top - ctrl.Top >= -10) And (triangle58_6.Left - (ctrl.Left - 30) <= 10 And (triangle58_6.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_6.Top = ctrl.Top
                                        triangle58_6.Left = ctrl.Left - 30

                                        triangle58_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 pixels further left on the same row. Its "d" key
            ' accepts any code from 1 to 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as in the first attempt and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If triangle58_6.Top - 53 = ctrl3.Top And triangle58_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated so that a tile snapped by the second attempt cannot
            ' land on an even-numbered placed tile.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this window, row one pairs chiffre2g with chiffre1d and row two pairs chiffre3d
            ' with chiffre1g, the reverse of the first attempt's sides.
            If trg2 = 1 Then
                Dim resultat2 As New calculseul
                resultat2.Show()
                If operation = 1 Then
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If

                    resultat2.signe1.Text = ":"
                End If
                ' Row two uses the left-hand neighbour's chiffre3d against this tile's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If

                        resultat2.signe2.Text = ":"
                    End If
                End If
                ' Row three is built exactly as in the first attempt, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4b
                        resultat2.chiffre6.Text = chiffre1h
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If


                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' The placeholders and disabling follow the same rules as the first attempt's
                ' window, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If

                ' The same chiffremultiple prefixing is applied, limited to the rows this attempt
                ' filled.
                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side attempt snapped: the tile is placed
        ' directly below a placed tile. The partner's "b" key must give code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()
                                ' The slot is 53 pixels below ctrl at the same Left. Example: ctrl
                                ' at Top 100, Left 200 and a drop at Top 160, Left 196 give 160 -
                                ' 100 - 53 = 7 and -4. That matches, and the tile snaps to Top
                                ' 153, Left 200.
                                If triangle58_6.Top - ctrl.Top - 53 <= 10 And (triangle58_6.Top - ctrl.Top - 53 >= -10) And (triangle58_6.Left - ctrl.Left <= 10 And (triangle58_6.Left - ctrl.Left >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle58_6.Top = ctrl.Top + 53
                                        triangle58_6.Left = ctrl.Left

                                        triangle58_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle58_6.Top = triangle58_1.Top
                                        triangle58_6.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 pixels to the left. Its "d" key accepts codes 1
            ' to 4, and the value is kept in chiffre3d as the second equation.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    If triangle58_6.Left - 30 = ctrl2.Left And triangle58_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed tile exactly 30 pixels to the right. Its "g" key must give code 2
            ' or 4. This attempt stores it in chiffre4g, and it is the third equation here rather
            ' than a tile above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle58_6.Left + 30 = ctrl3.Left And triangle58_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle58_6.Top = triangle58_1.Top
                                            triangle58_6.Left = triangle58_1.Left
                                            triangle58_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more for the position chosen by the third attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_6.Top = ctrl4.Top And triangle58_6.Left = ctrl4.Left And ctrl4.Name <> "triangle58_6" Then
                                    triangle58_6.Enabled = True
                                    triangle58_6.Top = triangle58_1.Top
                                    triangle58_6.Left = triangle58_1.Left
                                    triangle58_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this window, row one pairs chiffre2b with chiffre1h and row two pairs chiffre3d
            ' with chiffre1g.
            If trg3 = 1 Then
                Dim resultat3 As New calculseul
                resultat3.Show()
                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2b
                    resultat3.chiffre2.Text = chiffre1h
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If

                    resultat3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If

                        resultat3.signe2.Text = ":"
                    End If
                End If
                ' Unlike the other two windows, row three here pairs the right-hand neighbour's
                ' chiffre4g with this tile's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4g
                        resultat3.chiffre6.Text = chiffre1d
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If

                        resultat3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get the same "/" placeholders and disabled answer boxes as in the
                ' other windows.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If

                ' The same chiffremultiple prefixing is applied for the rows that exist.
                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no attempt snapped, the tile returns to triangle58_1's position. Enabled was never
        ' changed on this path, so the tile stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_6.Top = triangle58_1.Top
            triangle58_6.Left = triangle58_1.Left
        End If
        ' Exactly one trg flag can be set, because each later attempt is guarded by the earlier
        ' ones being zero. Each successful drop therefore adds one to compteurtriangle, which is
        ' then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
