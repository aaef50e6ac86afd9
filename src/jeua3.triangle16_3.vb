' Handles the release of the draggable triangle tile triangle16_3. A left release tries to snap it
' beside a disabled tile already placed in Panel1: first to that tile's right, then to its left,
' then above it. Each try checks the colour of the touching edge, then probes the tile's other
' sides for exact neighbours. A colour clash, or an overlap with a placed odd-numbered tile, sends
' the tile back to triangle16_2's position. A successful snap opens a calculseul form pairing the
' tile's fixed numbers with its neighbours' numbers under the current operation, and raises the
' placed-tile counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Button values other than 1 or 2 skip both
    ''' branches below and still run the full placement check without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle16_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_3.MouseUpEvent
        ' The right button hides this tile and shows triangle16_4 in its place; the left button
        ' ends the drag. The placement check below does not run after a right release.
        If e.button = 2 Then
            triangle16_3.Visible = False
            triangle16_4.Visible = True
            ' BringToFront puts the swapped-in tile on top of the panel's z-order, so it is drawn
            ' over any neighbour it overlaps.
            triangle16_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags are form-level fields that keep their values between releases, so they
        ' are cleared first. In each group of three, the first marks the anchoring neighbour and
        ' the other two mark extra neighbours on the tile's remaining sides. The right-side try
        ' uses the ...1 flags, the left-side try the ...2 flags and the above try the ...3 flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own three numbers, one per side. Each row of the result form pairs one of
        ' them with a neighbour's number. They are constants here, so every placement of this tile
        ' works with 5, 2 and 8.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 8
        ' Try 1, the tile to the right of a neighbour. The loops build every name from triangle1_2
        ' to triangle61_6 with an even suffix (2, 4 or 6) and scan Panel1 for each one. Names with
        ' no matching control are never matched and simply cost a scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. Only those whose Top is more than
                        ' one tile height (triangle1_1.Height) above socle1's Top can anchor the
                        ' drop.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur_triangle is
                            ' called next, and its answer is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a snap window of ±10 px on both axes around the spot 30 px
                            ' right of the neighbour. Example: with a neighbour at Left 200, Top
                            ' 100 and a release at Left 225, Top 105, 225 - 230 = -5 and 105 - 100
                            ' = 5 both fall inside, so the tile snaps to Left 230, Top 100.
                            If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And (triangle16_3.Left - (ctrl.Left + 30) <= 10 And triangle16_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 1 or 4 accept this edge; any other code rejects the
                                ' drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is handed the same coul…d name through chiffre,
                                    ' and its value is then taken from chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the neighbour's exact Top and offset Left.
                                    ' The later probes rely on this, because they test for exact
                                    ' pixel equality.
                                    triangle16_3.Top = ctrl.Top
                                    triangle16_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the test
                                    ' this handler's scans apply to other tiles. If several
                                    ' neighbours fall inside the window, each match re-snaps, and
                                    ' the last one scanned stands.
                                    triangle16_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop returns the tile to triangle16_2's position.
                                    ' Enabled has not been cleared on this path, so the tile stays
                                    ' draggable, and neither the result form nor the counter
                                    ' changes.
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Probe for a second neighbour exactly 30 px to the right at the same Top. This runs only
        ' after a successful anchor, so the tile's coordinates are already on the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge faces the tile, so the colour looked
                                ' up is coul…g, and only codes 2 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact match only: a tile at Left 230, Top 100 pairs with a
                                ' placed tile at Left 260, Top 100.
                                If triangle16_3.Left + 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The g value of the right-hand neighbour goes to row two,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash on a secondary edge undoes the whole placement.
                                        ' The tile is re-enabled because the anchor step already
                                        ' disabled it.
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Probe for a tile directly below: same Left and a Top 53 px greater. For example, a tile
        ' at Top 100 matches a placed tile at Top 153, whose h colour must be 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The lower tile's h value fills row three, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        triangle16_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the odd suffixes 1, 3 and 5. If a placed tile has exactly the tile's
        ' Top and Left, the drop is rejected. This runs even when trg1 is 0, so an unsnapped tile
        ' resting exactly on a placed odd tile is also sent back.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle16_3 itself has an odd suffix and is now disabled, so its
                            ' own name must be excluded, or every successful snap would match
                            ' itself.
                            If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                triangle16_3.Enabled = True
                                triangle16_3.Top = triangle16_2.Top
                                triangle16_3.Left = triangle16_2.Left
                                triangle16_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful anchor opens a new calculseul form. Show returns immediately, so the
        ' labels are filled while the form is already on screen.
        If trg1 = 1 Then
            Dim resultat As New calculseul()
            resultat.Show()
            ' operation picks the exercise, shown by the sign written into signe1: 1 gives "+", 2
            ' gives "-", 3 gives "x" and 4 gives ":".
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then ' soustraction
                ' The value that compares greater goes first, and on a tie the tile's own number
                ' leads. Example: a neighbour value of 3 against the tile's 5 shows 5 and then 3.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds. It only decides which factor
                ' is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division orders its operands the same way as subtraction, greater value first.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If
            ' Row two is filled only when a neighbour was found on the tile's right, using the
            ' same per-operation ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then ' soustraction
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' Row three holds the pair formed with the tile below, again with the same ordering
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4h
                    resultat.chiffre6.Text = chiffre1b
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then ' soustraction
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                    Else
                        resultat.chiffre5.Text = chiffre1b
                        resultat.chiffre6.Text = chiffre4h
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operand boxes and in its answer box, and
            ' the answer box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If

            ' When only row one is present, the total box is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". Rows two and three get
            ' these labels only if that row was filled.
            If chiffremultiple = 1 Then
                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' Try 2 runs only if try 1 found no anchor. The tile sits to the left of a neighbour, at
        ' 30 px less than that neighbour's Left, and the neighbour's g colour must be 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a neighbour at Left 200, Top 100 gives a target Left of
                                ' 170. A release at Left 178, Top 92 yields 8 and -8, inside the
                                ' ±10 window, so the tile snaps to Left 170, Top 100.
                                If triangle16_3.Top - ctrl.Top <= 10 And triangle16_3.Top - ctrl.Top >= -10 And (triangle16_3.Left - (ctrl.Left - 30) <= 10 And triangle16_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_3.Top = ctrl.Top
                                        triangle16_3.Left = ctrl.Left - 30
                                        triangle16_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set only on this left-side path;
                                        ' this handler never reads it or clears it.
                                        gauche = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second-side probe mirrors try 1: a placed tile exactly 30 px to the left whose d
            ' colour is 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' For example, a tile snapped to Left 170 pairs with a placed
                                    ' tile at Left 140 and the same Top.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Probe for a tile below, with the same rule as in try 1. A match fills chiffre4h and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle16_3.Top + 53 = ctrl3.Top And triangle16_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as before, now applied to the left-side placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For try 2, row one pairs the neighbour's g value with chiffre1d, and row two pairs
            ' chiffre3d with chiffre1g. Row three pairs chiffre4h with chiffre1b, and each
            ' operation keeps the same ordering rules.
            If trg2 = 1 Then
                Dim resultat As New calculseul()
                resultat.Show()
                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2g
                    resultat.chiffre2.Text = chiffre1d
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction
                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip for the multiplication order is made again for every row, so
                    ' the rows can differ.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        resultat.chiffre1.Text = chiffre2g
                        resultat.chiffre2.Text = chiffre1d
                    Else
                        resultat.chiffre1.Text = chiffre1d
                        resultat.chiffre2.Text = chiffre2g
                    End If
                    resultat.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and disabled exactly as in try 1.
                If trd2 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in try 1, applied to this try's
                ' row flags.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Try 3 runs only when neither side anchored. The tile sits 53 px above a placed tile with
        ' the same Left, and that tile's h colour must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The Top difference is offset by 53, so zero means exactly above.
                                ' Example: with a neighbour at Top 300, Left 150 and a release at
                                ' Top 255, Left 145, 255 - 300 + 53 = 8 and 145 - 150 = -5 are
                                ' both within ±10, so the tile snaps to Top 247, Left 150.
                                If triangle16_3.Top - ctrl.Top + 53 <= 10 And triangle16_3.Top - ctrl.Top + 53 >= -10 And ((triangle16_3.Left - ctrl.Left <= 10) And (triangle16_3.Left - ctrl.Left >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle16_3.Top = ctrl.Top - 53
                                        triangle16_3.Left = ctrl.Left
                                        triangle16_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_3.Top = triangle16_2.Top
                                        triangle16_3.Left = triangle16_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Probe for a placed tile 30 px to the left at the same Top; its d colour must be 1 or
            ' 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' For example, a tile at Left 150 pairs with a placed tile at
                                    ' Left 120.
                                    If triangle16_3.Left - 30 = ctrl2.Left And triangle16_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Probe for a placed tile 30 px to the right; its g colour must be 2 or 4. A match
            ' stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' For example, a tile at Left 150, Top 247 pairs with a placed
                                    ' tile at Left 180, Top 247.
                                    If triangle16_3.Left + 30 = ctrl3.Left And triangle16_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle16_3.Top = triangle16_2.Top
                                            triangle16_3.Left = triangle16_2.Left
                                            triangle16_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as before, now applied to the placement above.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_3.Top = ctrl4.Top And triangle16_3.Left = ctrl4.Left And ctrl4.Name <> "triangle16_3" Then
                                    triangle16_3.Enabled = True
                                    triangle16_3.Top = triangle16_2.Top
                                    triangle16_3.Left = triangle16_2.Left
                                    triangle16_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For try 3, row one pairs chiffre2h with chiffre1b, and row two uses chiffre3d with
            ' chiffre1g.
            If trg3 = 1 Then
                Dim resultat As New calculseul()
                resultat.Show()

                If operation = 1 Then
                    resultat.chiffre1.Text = chiffre2h
                    resultat.chiffre2.Text = chiffre1b
                    resultat.signe1.Text = "+"
                ElseIf operation = 2 Then ' soustraction
                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        resultat.chiffre1.Text = chiffre2h
                        resultat.chiffre2.Text = chiffre1b
                    Else
                        resultat.chiffre1.Text = chiffre1b
                        resultat.chiffre2.Text = chiffre2h
                    End If
                    resultat.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre3.Text = chiffre3d
                        resultat.chiffre4.Text = chiffre1g
                        resultat.signe2.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat.chiffre3.Text = chiffre3d
                            resultat.chiffre4.Text = chiffre1g
                        Else
                            resultat.chiffre3.Text = chiffre1g
                            resultat.chiffre4.Text = chiffre3d
                        End If
                        resultat.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat.chiffre5.Text = chiffre4h
                        resultat.chiffre6.Text = chiffre1b
                        resultat.signe3.Text = "+"
                    ElseIf operation = 2 Then ' soustraction
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            resultat.chiffre5.Text = chiffre4h
                            resultat.chiffre6.Text = chiffre1b
                        Else
                            resultat.chiffre5.Text = chiffre1b
                            resultat.chiffre6.Text = chiffre4h
                        End If
                        resultat.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows are blanked and disabled, and the total box follows the same rule
                ' as in the other tries.
                If trd3 = 0 Then
                    resultat.chiffre3.Text = "/"
                    resultat.chiffre4.Text = "/"
                    resultat.resultat2.Text = "/"
                    resultat.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat.chiffre5.Text = "/"
                    resultat.chiffre6.Text = "/"
                    resultat.resultat3.Text = "/"
                    resultat.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    resultat.total.Text = "/"
                    resultat.total.Enabled = False
                End If
                ' The multiplier labels again appear only beside the rows that were filled.
                If chiffremultiple = 1 Then
                    resultat.m1.Text = nombrechiffre & " x"
                    resultat.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat.m3.Text = nombrechiffre & " x"
                        resultat.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat.m5.Text = nombrechiffre & " x"
                        resultat.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' A successful anchor in any try adds one to compteurtriangle and shows it in the compteur
        ' label. Rejected drops leave through Exit Sub before reaching this point, so they are
        ' never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the tile goes back to triangle16_2's position. It stays enabled
        ' there, because only a successful anchor disables it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_3.Top = triangle16_2.Top
            triangle16_3.Left = triangle16_2.Left

        End If
    End Sub


End Class
