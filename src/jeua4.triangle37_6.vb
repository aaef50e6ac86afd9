' Handles the drop of tile triangle37_6 on the board in Panel1. A right click swaps it for
' triangle37_1; any other release tries to attach it to an already placed tile. Three anchors are
' tried in turn: right of a placed odd-numbered tile, left of one, then 53 pixels below one, each
' only when the earlier ones found nothing. Once anchored, the tile's remaining edges are checked
' against exact neighbours using the colour code in couleur, read after couleur_triangle runs, and
' edge values from chiffrage are paired with this tile's own numbers 7, 1 and 4. A placement opens
' a calculseul form and raises the shared tile counter; a colour mismatch or an overlap sends the
' tile back to triangle37_1's position.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle37_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_6.MouseUpEvent
        ' At most one of these forms is created per drop, since the three anchor attempts exclude
        ' each other; each is a new window, so earlier exercises stay open.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' The right button hides this tile and shows its triangle37_1 variant in front. The rest of
        ' the handler does not run for triangle37_6.
        If e.button = 2 Then
            triangle37_6.Visible = False
            triangle37_1.Visible = True
            triangle37_1.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown before the drop is evaluated. Other buttons fall
        ' through and are evaluated the same way.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' The nine flags record, per attempt (1 right of anchor, 2 left of anchor, 3 below
        ' anchor), whether the anchor (g), the second neighbour (d) and the third neighbour (h)
        ' matched. They must be zeroed first because the later blocks branch on them and they are
        ' shared form state left over from the previous drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own edge numbers: left edge 7, right edge 1, top edge 4. They are the second
        ' operand of every operation shown in calculseul.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 4
        ' Attempt 1: look for any placed (disabled) odd-numbered tile, names triangle1_1 to
        ' triangle61_5 with suffix 1, 3 or 5, whose right side this tile was dropped against.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each name is rebuilt and then looked up by scanning all of Panel1.Controls, so
                ' the cost is 61 x 3 full scans; names that do not exist simply never match.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed tiles, and the drop must be above
                        ' socle1 by at least one tile height (triangle1_1.Height); drops lower
                        ' down are never snapped here.
                        If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter prefix "triangle". For
                            ' example triangle12_3 gives "12_3", so couleur1 becomes "coul12_3d",
                            ' naming that tile's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' before it; the same order holds for chiffre before every chiffrage
                            ' call below.
                            couleur_triangle()
                            ' Tolerance test: the drop must lie within 10 pixels both ways of the
                            ' slot 30 pixels right of the anchor. Example: anchor at Left 200, Top
                            ' 100, drop at Left 236, Top 95 gives 236 - 230 = 6 and -5, so it
                            ' snaps.
                            If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And (triangle37_6.Left - (ctrl.Left + 30) <= 10 And triangle37_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's right edge accepts colour codes 1 or 4; 4 is
                                ' accepted on every edge tested in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact slot. The neighbour checks below compare
                                    ' positions with =, so this exact placement is what lets them
                                    ' find adjacent tiles.
                                    triangle37_6.Top = ctrl.Top
                                    triangle37_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is also how the
                                    ' scans recognise placed tiles; the loop keeps running, so
                                    ' later candidates are compared against the snapped position.
                                    triangle37_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A near match with the wrong colour rejects the drop outright
                                    ' and sends the tile back to triangle37_1's position; no other
                                    ' anchor is tried.
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for attempt 1: a placed odd tile exactly 30 pixels to the right on the
        ' same row, whose left edge (g) must then have code 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' Same name-and-scan lookup as the anchor search, but positions must match
                    ' exactly, with no tolerance.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the "g" suffix selects the neighbour's left edge, the one
                                ' touching this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Only an existing neighbour is checked; if none sits in that
                                ' slot, trd1 stays 0 and the second operation is later shown as
                                ' "/".
                                If triangle37_6.Left + 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                    ' An accepted neighbour stores its left-edge value, taken from
                                    ' chiffreg after chiffrage, in chiffre3g for the second
                                    ' operation.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection after snapping must also undo the Enabled =
                                        ' False set during the anchor match; otherwise the tile
                                        ' would stay marked as placed at its return position.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for attempt 1: a placed odd tile directly above, exactly 53 pixels
        ' higher at the same Left, whose bottom edge (b) must have code 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 pixels is the row pitch used throughout this handler.
                                ' Example: this tile at Top 153 matches a tile at Top 100.
                                If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                    ' The neighbour's bottom value, taken from chiffreb after
                                    ' chiffrage, goes into chiffre4b; attempt 2 reuses the same
                                    ' variable.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: an already placed even-numbered tile (suffix 2, 4 or 6) at exactly this
        ' position means the slot is taken, so the drop is undone. triangle37_6 is itself
        ' even-numbered and is excluded by name.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This runs even when attempt 1 found no anchor. The tile then has not
                            ' moved, so it only triggers if it was released exactly on top of
                            ' another placed even tile.
                            If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                ' Enabled is restored so the tile can be dragged again; this also
                                ' undoes the disable done on snapping.
                                triangle37_6.Enabled = True
                                triangle37_6.Top = triangle37_1.Top
                                triangle37_6.Left = triangle37_1.Left
                                triangle37_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Builds the exercise for attempt 1: row 1 pairs the anchor's right edge with this tile's
        ' left edge (7), row 2 the right neighbour's left edge with this tile's right edge (1),
        ' row 3 the top neighbour's bottom edge with this tile's top edge (4).
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            ' The operation value selects the operator: 1 "+", 2 "-", 3 "x", 4 ":". Any other
            ' value leaves the signs and operands as the form created them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first. Example with chiffre2d = 3: 3 > 7
                ' is false, so the form shows 7 - 3. Equal values take the Else branch, which
                ' gives the same display either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the order does not matter, so it is randomised. Rnd() returns values in
                ' [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Example: Rnd() = 0.7 gives Int(2.4) =
                ' 2, which puts this tile's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only if the right neighbour matched; otherwise the block at
            ' the end of this section fills it with "/".
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row follows the same operator rules, using the top neighbour's bottom
            ' value and this tile's top value 4.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour show "/" and have their result box disabled, so only real
            ' operations can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With only the first row filled, there is no sum of results to enter, so the total
            ' field is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand label shown gets the multiplier prefix
            ' nombrechiffre & " x"; empty rows keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only if attempt 1 found no anchor. It looks for a placed odd tile whose
        ' left side this tile was dropped against, matching that tile's left edge (g) with this
        ' tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 pixel tolerance, but the target slot is 30 pixels left
                                ' of the anchor. Example: anchor at Left 200, drop at Left 165,
                                ' gives 165 - 170 = -5, so it snaps to Left 170.
                                If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And (triangle37_6.Left - (ctrl.Left - 30) <= 10 And triangle37_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's left edge must have code 2 or 4; its value,
                                    ' taken from chiffreg after chiffrage, becomes chiffre2g.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_6.Top = ctrl.Top
                                        ' The snap to Left - 30 is exact, so the neighbour tests
                                        ' below can use =.
                                        triangle37_6.Left = ctrl.Left - 30
                                        triangle37_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt; it is shared form
                                        ' state and is not reset anywhere in this handler.
                                        gauche = 1

                                    Else
                                        ' A wrong colour rejects the drop and stops; attempt 3 is
                                        ' not tried, because the Exit Sub leaves the handler.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next

                Next
            Next
            ' Second neighbour for attempt 2: a placed odd tile exactly 30 pixels to the left,
            ' whose right edge (d) must have code 1 or 4; its value goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact comparison again relies on the snap above; a tile that
                                    ' is only nearby is ignored rather than rejected.
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour for attempt 2 is the tile directly above, tested exactly as in
            ' attempt 1 and written to the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Same 53-pixel row test as before; without an exact match,
                                    ' trh2 stays 0.
                                    If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test as in attempt 1, repeated because attempt 2 may have moved the
            ' tile to a new slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Exercise for attempt 2: row 1 pairs the anchor's left edge with this tile's right
            ' edge (1), row 2 the left neighbour's right edge with this tile's left edge (7), row
            ' 3 the top neighbour with this tile's top edge (4).
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                ' Operator rules match attempt 1: larger operand first for "-" and ":", random
                ' order for "x".
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' Row 2 of this form uses chiffre3d, the left neighbour's right edge, against this
                ' tile's left value 7.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when a tile sits exactly 53 pixels above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours are blanked and disabled exactly as for the attempt 1 form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Attempt 3 runs only if neither side anchor matched. It hangs this tile below a placed
        ' odd tile, matching that tile's bottom edge (b) with this tile's top edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is applied to the offset minus 53. Example: anchor
                                ' at Top 100, drop at Top 160, gives 160 - 100 - 53 = 7, within
                                ' 10, so it snaps to Top 153 and the anchor's Left.
                                If triangle37_6.Top - ctrl.Top - 53 <= 10 And triangle37_6.Top - ctrl.Top - 53 >= -10 And (triangle37_6.Left - ctrl.Left <= 10 And triangle37_6.Left - ctrl.Left >= -10) Then


                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping one row down at the same Left sets up the exact
                                        ' side checks that follow.
                                        triangle37_6.Top = ctrl.Top + 53
                                        triangle37_6.Left = ctrl.Left
                                        triangle37_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' Left neighbour for attempt 3: a placed odd tile exactly 30 pixels left whose right
            ' edge (d) has code 1 or 4; its value goes into chiffre3d, and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour is required to sit on the snapped row, so the
                                    ' snap above must come first.
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour for attempt 3: a placed odd tile exactly 30 pixels right whose left
            ' edge (g) has code 2 or 4. It uses the h-row flag trh3 and chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Here the third row holds a side neighbour, not a top one,
                                    ' because this tile's top edge is already used by the anchor.
                                    If triangle37_6.Left + 30 = ctrl3.Left And triangle37_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated once more, for the position chosen by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for attempt 3: row 1 pairs the anchor's bottom edge with this tile's top
            ' edge (4), row 2 the left neighbour with this tile's left edge (7), row 3 the right
            ' neighbour with this tile's right edge (1).
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                ' Operator handling matches the other two forms: sum, larger-first difference,
                ' random-order product, larger-first quotient.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If

                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' Row 2 is the left neighbour's right value against 7.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is the right neighbour's left value chiffre4g against this tile's right
                ' value 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked and disabled as in the other forms; the total
                ' is disabled only when both side rows are empty.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No anchor in any attempt: the tile returns to triangle37_1's position. It stays enabled,
        ' since it was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle37_6.Top = triangle37_1.Top
            triangle37_6.Left = triangle37_1.Left
        End If
        ' The placement counter rises once per successful drop and is shown in compteur. Rejected
        ' drops leave the handler earlier and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
