' Handles the mouse release on one draggable triangle tile on a board panel. A right release swaps
' it for a sibling tile. A left release tries three anchor placements next to an already placed
' (disabled) tile, one after another. Each placement checks the colour codes on every touching
' side and looks for overlaps. Any mismatch or overlap sends the tile back to triangle11_1's spot.
' On success it opens a calculseul window with one arithmetic row per touching side and raises the
' placed-tile counter.
Imports System.Timers
Imports System.Runtime.InteropServices

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placements are tried in a fixed order: to the right of a placed tile (+30 px), then to the
    ''' left (-30 px), then below (+53 px). Each is tried only when the earlier ones found no
    ''' anchor. An accepted anchor is followed by lookups of the other two sides, then an overlap
    ''' scan, then the popup. A rejection exits before the popup and the counter, so those two only
    ''' ever reflect a fully accepted drop.
    ''' </summary>
    Private Sub triangle11_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_4.MouseUpEvent
        ' A right release swaps this tile for triangle11_5 by visibility. The right button exits
        ' here, so the placement checks below do not run on a right release.
        If e.button = 2 Then
            triangle11_4.Visible = False
            triangle11_5.Visible = True
            triangle11_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' The flag is cleared before any of the early exits below, so it ends false after
            ' every left release, whether or not the drop is accepted.
            _mouseDown = False

        End If
        ' These flags live on the form and still hold the previous drop's result, so they are
        ' cleared on every release. trg1..trg3 record which anchor placement succeeded. The trd
        ' and trh flags record whether the two further sides found a matching neighbour, and so
        ' whether popup rows 2 and 3 are filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers on this tile's three sides. In every popup, chiffre1g is paired
        ' with a tile 30 px to the left, chiffre1d with one 30 px to the right, and chiffre1h with
        ' one 53 px above.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5
        ' Anchor search for the right-of placement. Each name triangleN_1, _3 and _5, for N from 1
        ' to 61, is built and matched against Panel1's controls by name, so only odd-suffixed
        ' tiles can anchor. Names with no control are skipped silently. The loop does not stop at
        ' the first hit, so a later match can override an earlier snap.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (already placed) tiles count. The drop must also be higher
                        ' than socle1's top minus one tile height, so a drop on or just above the
                        ' base never snaps.
                        If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 removes the eight letters of "triangle"; for
                            ' example "triangle11_3" gives "11_3", so couleur1 becomes
                            ' "coul11_3d". couleur is tested right after couleur_triangle runs on
                            ' this name, so couleur1 must be set first. The trailing letter picks
                            ' which side of the placed tile is read.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 px both ways around the spot 30 px right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a drop at
                            ' Left 135, Top 195 give 5 and -5, both in range, so the tile snaps to
                            ' Left 130, Top 200.
                            If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left + 30) <= 10 And triangle11_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 accept this side; any other code is a mismatch.
                                ' Code 4 is accepted by every side test in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre must hold the same name before chiffrage runs. The
                                    ' value for this side is then read from chiffred and kept in
                                    ' chiffre2d for the first popup row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot is what lets the neighbour scans
                                    ' below use exact equality instead of the 10 px tolerance.
                                    triangle11_4.Top = ctrl.Top
                                    triangle11_4.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is what every
                                    ' scan tests. It is also why the overlap scan must exclude
                                    ' triangle11_4 by name.
                                    triangle11_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatch moves the tile onto triangle11_1's position and
                                    ' leaves before the overlap scan, the popup and the counter.
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next a

        ' Second side: with the tile snapped, a placed tile exactly 30 px further right on the
        ' same Top is sought, with no tolerance. That tile's "g" side must have code 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality only works because the anchor step moved the tile onto
                                ' exact coordinates. A neighbour off by one pixel is simply not
                                ' found and leaves trd1 at 0.
                                If triangle11_4.Left + 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this tile's chiffre1d in the
                                        ' popup's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        ' The tile is re-enabled because the anchor step disabled
                                        ' it. It leaves unplaced, and trg1 stays 1 only in form
                                        ' state that the next release resets.
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next c
        End If
        ' Third side: a placed tile with the same Left whose Top is 53 px smaller, that is,
        ' directly above. Its "b" side must have code 2 or 4, and its value is paired with
        ' chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: this tile at Top 253 matches a placed tile at Top 200
                                ' and the same Left.
                                If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared by the right-of and left-of
                                        ' placements. Only one of them can run per release,
                                        ' because the left-of placement needs trg1 to be 0.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next f
        End If

        ' Overlap scan over even-suffixed names (_2, _4, _6). If another placed tile sits at
        ' exactly this position, the drop is undone. It is not gated on trg1, so it also runs when
        ' no anchor was found. It runs before the popup, so an undone drop never opens a window.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle11_4 is itself even-suffixed and was disabled by the snap,
                            ' so without the name test it would always find itself and reject
                            ' every drop.
                            If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                triangle11_4.Enabled = True
                                triangle11_4.Top = triangle11_1.Top
                                triangle11_4.Left = triangle11_1.Left
                                triangle11_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next h
        ' Popup for the right-of placement. Row 1 always comes from the anchor pair (chiffre2d
        ' with chiffre1g); rows 2 and 3 are filled only when their flags are set. operation picks
        ' the sign: 1 "+", 2 "-", 3 "x", 4 ":". Any other value leaves numbers and signs unset.
        If trg1 = 1 Then
            Dim popup As New calculseul
            ' The window is shown first and filled afterwards; each assignment below updates the
            ' visible controls.
            popup.Show()
            If operation = 1 Then
                popup.chiffre1.Text = chiffre2d
                popup.chiffre2.Text = chiffre1g
                popup.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For "-" the operand that compares greater is written first; when the two are
                ' equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    popup.chiffre1.Text = chiffre2d
                    popup.chiffre2.Text = chiffre1g
                Else

                    popup.chiffre1.Text = chiffre1g
                    popup.chiffre2.Text = chiffre2d
                End If
                popup.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2; for example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    popup.chiffre1.Text = chiffre2d
                    popup.chiffre2.Text = chiffre1g
                Else
                    popup.chiffre1.Text = chiffre1g
                    popup.chiffre2.Text = chiffre2d
                End If
                popup.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' ":" uses the same larger-first rule as "-".
                If chiffre2d > chiffre1g Then
                    popup.chiffre1.Text = chiffre2d
                    popup.chiffre2.Text = chiffre1g

                Else
                    popup.chiffre1.Text = chiffre1g
                    popup.chiffre2.Text = chiffre2d

                End If
                popup.signe1.Text = ":"

            End If
            ' Row 2 pairs the right-hand neighbour's value with this tile's chiffre1d, under the
            ' same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    popup.chiffre3.Text = chiffre3g
                    popup.chiffre4.Text = chiffre1d
                    popup.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        popup.chiffre3.Text = chiffre3g
                        popup.chiffre4.Text = chiffre1d

                    Else

                        popup.chiffre3.Text = chiffre1d
                        popup.chiffre4.Text = chiffre3g
                    End If
                    popup.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        popup.chiffre3.Text = chiffre3g
                        popup.chiffre4.Text = chiffre1d
                    Else
                        popup.chiffre3.Text = chiffre1d
                        popup.chiffre4.Text = chiffre3g
                    End If
                    popup.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        popup.chiffre3.Text = chiffre3g
                        popup.chiffre4.Text = chiffre1d

                    Else

                        popup.chiffre3.Text = chiffre1d
                        popup.chiffre4.Text = chiffre3g
                    End If
                    popup.signe2.Text = ":"

                End If
            End If
            ' Row 3 pairs the value of the tile above with chiffre1h, under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    popup.chiffre5.Text = chiffre4b
                    popup.chiffre6.Text = chiffre1h
                    popup.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        popup.chiffre5.Text = chiffre4b
                        popup.chiffre6.Text = chiffre1h

                    Else
                        popup.chiffre5.Text = chiffre1h
                        popup.chiffre6.Text = chiffre4b

                    End If
                    popup.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        popup.chiffre5.Text = chiffre4b
                        popup.chiffre6.Text = chiffre1h
                    Else
                        popup.chiffre5.Text = chiffre1h
                        popup.chiffre6.Text = chiffre4b
                    End If
                    popup.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        popup.chiffre5.Text = chiffre4b
                        popup.chiffre6.Text = chiffre1h
                    Else
                        popup.chiffre5.Text = chiffre1h
                        popup.chiffre6.Text = chiffre4b
                    End If
                    popup.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operands and in its result box. The
            ' result box is disabled so nothing can be typed into it.
            If trd1 = 0 Then
                popup.chiffre3.Text = "/"
                popup.chiffre4.Text = "/"
                popup.resultat2.Text = "/"
                popup.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                popup.chiffre5.Text = "/"
                popup.chiffre6.Text = "/"
                popup.resultat3.Text = "/"
                popup.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                popup.total.Text = "/"
                popup.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled row gets nombrechiffre followed by " x" in
            ' front of both operands. Rows shown as "/" keep their m labels as calculseul sets
            ' them.
            If chiffremultiple = 1 Then
                popup.m1.Text = nombrechiffre & " x"
                popup.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    popup.m3.Text = nombrechiffre & " x"
                    popup.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    popup.m5.Text = nombrechiffre & " x"
                    popup.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Left-of placement, tried only when no right-of anchor was found. The tile snaps 30 px
        ' left of a placed odd-suffixed tile whose "g" side has code 1 or 4. That value is later
        ' paired with this tile's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10 px tolerance applies, now around ctrl.Left - 30.
                                ' Example: a candidate at Left 100 and a drop at Left 62 give 62 -
                                ' 70 = -8, so the tile snaps to Left 70.
                                If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left - 30) <= 10 And triangle11_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_4.Top = ctrl.Top
                                        triangle11_4.Left = ctrl.Left - 30
                                        triangle11_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not cleared
                                        ' anywhere in this handler, so it keeps its value across
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next a

            ' Second side: a placed tile exactly 30 px further left whose "d" side has code 3 or
            ' 4. Its value, chiffre3d, is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            ' The tile is re-enabled because the anchor step had
                                            ' disabled it.
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next c
            End If

            ' Third side: a placed tile directly above, exactly as in the right-of placement,
            ' reusing chiffre4b and chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If

            ' The overlap scan is repeated for the left-of position. Without a snap the tile has
            ' not moved, so this repeats the earlier scan's result.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next h
            ' Popup for the left-of placement. Row 1 is chiffre2g with chiffre1d, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4b with chiffre1h. The sign and
            ' ordering rules are the same as in the first popup.
            If trg2 = 1 Then
                Dim popup2 As New calculseul
                popup2.Show()
                If operation = 1 Then
                    popup2.chiffre1.Text = chiffre2g
                    popup2.chiffre2.Text = chiffre1d
                    popup2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        popup2.chiffre1.Text = chiffre2g
                        popup2.chiffre2.Text = chiffre1d
                    Else
                        popup2.chiffre1.Text = chiffre1d
                        popup2.chiffre2.Text = chiffre2g
                    End If
                    popup2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip: mul 1 keeps the neighbour's value first, and mul 2 puts this
                    ' tile's number first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        popup2.chiffre1.Text = chiffre2g
                        popup2.chiffre2.Text = chiffre1d
                    Else
                        popup2.chiffre1.Text = chiffre1d
                        popup2.chiffre2.Text = chiffre2g
                    End If
                    popup2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        popup2.chiffre1.Text = chiffre2g
                        popup2.chiffre2.Text = chiffre1d
                    Else
                        popup2.chiffre1.Text = chiffre1d
                        popup2.chiffre2.Text = chiffre2g
                    End If

                    popup2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        popup2.chiffre3.Text = chiffre3d
                        popup2.chiffre4.Text = chiffre1g
                        popup2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            popup2.chiffre3.Text = chiffre3d
                            popup2.chiffre4.Text = chiffre1g
                        Else
                            popup2.chiffre3.Text = chiffre1g
                            popup2.chiffre4.Text = chiffre3d
                        End If
                        popup2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            popup2.chiffre3.Text = chiffre3d
                            popup2.chiffre4.Text = chiffre1g
                        Else
                            popup2.chiffre3.Text = chiffre1g
                            popup2.chiffre4.Text = chiffre3d
                        End If
                        popup2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            popup2.chiffre3.Text = chiffre3d
                            popup2.chiffre4.Text = chiffre1g
                        Else
                            popup2.chiffre3.Text = chiffre1g
                            popup2.chiffre4.Text = chiffre3d
                        End If

                        popup2.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        popup2.chiffre5.Text = chiffre4b
                        popup2.chiffre6.Text = chiffre1h
                        popup2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            popup2.chiffre5.Text = chiffre4b
                            popup2.chiffre6.Text = chiffre1h
                        Else
                            popup2.chiffre5.Text = chiffre1h
                            popup2.chiffre6.Text = chiffre4b
                        End If
                        popup2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            popup2.chiffre5.Text = chiffre4b
                            popup2.chiffre6.Text = chiffre1h
                        Else
                            popup2.chiffre5.Text = chiffre1h
                            popup2.chiffre6.Text = chiffre4b
                        End If
                        popup2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            popup2.chiffre5.Text = chiffre4b
                            popup2.chiffre6.Text = chiffre1h
                        Else
                            popup2.chiffre5.Text = chiffre1h
                            popup2.chiffre6.Text = chiffre4b
                        End If
                        popup2.signe3.Text = ":"

                    End If
                End If
                ' Missing rows, the total and the m labels are handled exactly as in the first
                ' popup, using trd2 and trh2.
                If trd2 = 0 Then
                    popup2.chiffre3.Text = "/"
                    popup2.chiffre4.Text = "/"
                    popup2.resultat2.Text = "/"
                    popup2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    popup2.chiffre5.Text = "/"
                    popup2.chiffre6.Text = "/"
                    popup2.resultat3.Text = "/"
                    popup2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    popup2.total.Text = "/"
                    popup2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    popup2.m1.Text = nombrechiffre & " x"
                    popup2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        popup2.m3.Text = nombrechiffre & " x"
                        popup2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        popup2.m5.Text = nombrechiffre & " x"
                        popup2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Below placement, tried only when neither side placement found an anchor. The tile must
        ' land within 10 px of the spot 53 px under a placed odd-suffixed tile at the same Left.
        ' That tile's "b" side must have code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a candidate at Top 200, Left 100 and a drop at Top 258,
                                ' Left 96 give 258 - 200 - 53 = 5 and 96 - 100 = -4, both in
                                ' range, so the tile snaps to Top 253, Left 100.
                                If triangle11_4.Top - ctrl.Top - 53 <= 10 And triangle11_4.Top - ctrl.Top - 53 >= -10 And triangle11_4.Left - ctrl.Left <= 10 And triangle11_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h, since the anchor
                                        ' sits above this tile.
                                        chiffre2b = chiffreb
                                        triangle11_4.Top = ctrl.Top + 53
                                        triangle11_4.Left = ctrl.Left
                                        triangle11_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next a
            ' Second side: a placed tile exactly 30 px to the left whose "d" side has code 3 or 4.
            ' It fills chiffre3d, which is paired with chiffre1g, as in the left-of placement.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next c
            End If
            ' Third side here is the right-hand neighbour, not a tile above: its "g" side needs
            ' code 1 or 4. Its value goes to chiffre4g and is paired with chiffre1d in row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle11_4.Left + 30 = ctrl3.Left And triangle11_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            ' The tile is re-enabled because the below snap
                                            ' disabled it.
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next f
            End If
            ' The overlap scan runs a third time, now on the below position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next h

            ' Popup for the below placement. Row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4g with chiffre1d. The sign and ordering rules
            ' are the same as in the other popups.
            If trg3 = 1 Then
                Dim popup3 As New calculseul
                popup3.Show()
                If operation = 1 Then
                    popup3.chiffre1.Text = chiffre2b
                    popup3.chiffre2.Text = chiffre1h
                    popup3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        popup3.chiffre1.Text = chiffre2b
                        popup3.chiffre2.Text = chiffre1h
                    Else
                        popup3.chiffre1.Text = chiffre1h
                        popup3.chiffre2.Text = chiffre2b
                    End If
                    popup3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same coin flip, mul 1 keeps chiffre2b first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        popup3.chiffre1.Text = chiffre2b
                        popup3.chiffre2.Text = chiffre1h
                    Else
                        popup3.chiffre1.Text = chiffre1h
                        popup3.chiffre2.Text = chiffre2b
                    End If
                    popup3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        popup3.chiffre1.Text = chiffre2b
                        popup3.chiffre2.Text = chiffre1h
                    Else
                        popup3.chiffre1.Text = chiffre1h
                        popup3.chiffre2.Text = chiffre2b
                    End If

                    popup3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        popup3.chiffre3.Text = chiffre3d
                        popup3.chiffre4.Text = chiffre1g
                        popup3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            popup3.chiffre3.Text = chiffre3d
                            popup3.chiffre4.Text = chiffre1g
                        Else
                            popup3.chiffre3.Text = chiffre1g
                            popup3.chiffre4.Text = chiffre3d
                        End If
                        popup3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            popup3.chiffre3.Text = chiffre3d
                            popup3.chiffre4.Text = chiffre1g
                        Else
                            popup3.chiffre3.Text = chiffre1g
                            popup3.chiffre4.Text = chiffre3d
                        End If
                        popup3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            popup3.chiffre3.Text = chiffre3d
                            popup3.chiffre4.Text = chiffre1g
                        Else
                            popup3.chiffre3.Text = chiffre1g
                            popup3.chiffre4.Text = chiffre3d
                        End If

                        popup3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        popup3.chiffre5.Text = chiffre4g
                        popup3.chiffre6.Text = chiffre1d
                        popup3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            popup3.chiffre5.Text = chiffre4g
                            popup3.chiffre6.Text = chiffre1d
                        Else
                            popup3.chiffre5.Text = chiffre1d
                            popup3.chiffre6.Text = chiffre4g
                        End If
                        popup3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            popup3.chiffre5.Text = chiffre4g
                            popup3.chiffre6.Text = chiffre1d
                        Else
                            popup3.chiffre5.Text = chiffre1d
                            popup3.chiffre6.Text = chiffre4g
                        End If
                        popup3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            popup3.chiffre5.Text = chiffre4g
                            popup3.chiffre6.Text = chiffre1d
                        Else
                            popup3.chiffre5.Text = chiffre1d
                            popup3.chiffre6.Text = chiffre4g
                        End If

                        popup3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows, the total and the m labels follow the same rules as the other
                ' popups, using trd3 and trh3.
                If trd3 = 0 Then
                    popup3.chiffre3.Text = "/"
                    popup3.chiffre4.Text = "/"
                    popup3.resultat2.Text = "/"
                    popup3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    popup3.chiffre5.Text = "/"
                    popup3.chiffre6.Text = "/"
                    popup3.resultat3.Text = "/"
                    popup3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    popup3.total.Text = "/"
                    popup3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    popup3.m1.Text = nombrechiffre & " x"
                    popup3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        popup3.m3.Text = nombrechiffre & " x"
                        popup3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        popup3.m5.Text = nombrechiffre & " x"
                        popup3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No placement found an anchor, so the tile returns to triangle11_1's position. No snap
        ' happened, so it is still enabled and can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_4.Top = triangle11_1.Top
            triangle11_4.Left = triangle11_1.Left

        End If
        ' The counter rises by one only for an accepted drop, since every rejection exited
        ' earlier. The new count is written to compteur's Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
