' Handles the release of the draggable tile triangle55_5 on Panel1, snapping it next to an already
' placed tile and opening a calculseul exercise window when the drop fits. It tries three kinds of
' attachment in a fixed order: a tile on its left, then a tile on its right, then a tile below.
' Each attempt tests the edge colour of the matching neighbour, then checks the tile's other
' sides, then rejects any overlap. The trg, trd and trh flags and the chiffre fields pass results
' from the scans to the window-filling code and the counter update. Any rejection moves the tile
' back to triangle55_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Only the right button returns early. Otherwise
    ''' each pass starts from all nine flags at zero, so the result of a previous drop cannot leak
    ''' into this one. A successful drop opens exactly one calculseul window and bumps the counter.
    ''' Any rejected edge colour or overlap returns early, before the counter code, so the counter
    ''' only counts drops that passed every check. If nothing is near enough, the tile falls through
    ''' to the reset at the end.
    ''' </summary>
    Private Sub triangle55_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_5.MouseUpEvent
        ' Button 2 is the right button: this tile is hidden and triangle55_6 is shown on top in its
        ' place, and the placement checks below do not run.
        If e.button = 2 Then
            triangle55_5.Visible = False
            triangle55_6.Visible = True
            triangle55_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; other non-right buttons still run the placement
        ' checks with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Three flag sets, one per attachment kind. Index 1 is the left-neighbour case, 2 the
        ' right-neighbour case and 3 the below case. In each set, trg says the main anchor
        ' matched, trd says a second horizontal neighbour matched and trh says a tile below
        ' matched. The calculseul code reads these to decide which rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own three edge numbers. chiffre1g pairs with a neighbour's
        ' right-edge number, chiffre1d with a left-edge number and chiffre1b with the number of a
        ' tile below, as the exercise-filling code shows.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1


        ' Builds every name from triangle1_2 to triangle61_6 with an even suffix and compares it
        ' with each control in Panel1. That is 183 names, each checked against the whole control
        ' list, so a drop costs 183 passes over Panel1.Controls. Only even-suffixed tiles can act
        ' as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Mid(triangle, 9, 12) drops the eight-character prefix "triangle". For example
                ' "triangle12_4" gives "12_4", which becomes the key "coul12_4d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how the code marks a tile as already placed; this
                        ' handler sets it on the dropped tile when it snaps. Only anchors lying
                        ' above socle1.Top minus one tile height qualify. The neighbour scans
                        ' further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' couleur1 names the anchor's edge that touches this tile ("d" here).
                            ' couleur is read right after couleur_triangle() runs, so couleur1
                            ' must be set first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance window of ±10 pixels on both axes around the slot 30
                            ' pixels to the right of the anchor. Example: anchor at Left 100, Top
                            ' 200 and tile dropped at Left 137, Top 195 gives 137 - 130 = 7 and
                            ' 195 - 200 = -5. Both are within range, so the tile snaps to Left
                            ' 130, Top 200.
                            If triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10 And (triangle55_5.Left - (ctrl.Left + 30)) <= 10 And (triangle55_5.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The anchor's edge colour decides acceptance: 3 or 4 accepts. Any
                                ' other value sends the tile back at once, even if a later anchor
                                ' in the loop would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage() is called with chiffre set to the same key, and
                                    ' its result is read from chiffred. The loop has no early
                                    ' exit, so if two anchors fall inside the window, the last one
                                    ' matched sets the stored number and the final position.
                                    chiffre2d = chiffred

                                    triangle55_5.Top = ctrl.Top
                                    triangle55_5.Left = ctrl.Left + 30
                                    triangle55_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the tile on triangle55_2's coordinates.
                                    ' Enabled is not touched here, because the tile has not been
                                    ' disabled on this path unless an earlier anchor in the same
                                    ' loop matched.
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Runs only after a snap. The tile now sits exactly on the grid, so the neighbour tests
        ' below use exact equality rather than the ±10 window.
        If trg1 = 1 Then

            ' Looks for a placed tile exactly 30 pixels to the right of the snapped tile on the
            ' same row. Its "g" edge faces this tile.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Both coordinates must match exactly. A tile one pixel off is
                                ' ignored instead of rejected.
                                If triangle55_5.Left + 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                    ' The right neighbour accepts colours 2 or 4. Its number goes
                                    ' to chiffre3g through chiffreg, and trd1 marks the second
                                    ' exercise row as used.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the anchor rejection, this path re-enables the
                                        ' tile, since the snap has already disabled it.
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Checks for a placed tile directly below the snapped tile, at Top + 53 on the same Left.
        ' Any colour from 1 to 4 is accepted on its "h" edge; any other value rejects the drop.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The 53-pixel vertical offset matches the one used when snapping
                                ' a tile above an anchor in the third branch.
                                If triangle55_5.Top + 53 = ctrl3.Top And triangle55_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        triangle55_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap guard over the odd-suffixed names (_1, _3, _5). The dropped tile is named
        ' triangle55_5, an odd suffix, and it was just disabled, so the name test stops it from
        ' matching itself. This guard runs even when no anchor matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Exact position equality. Any other placed odd tile at the same spot
                            ' means two tiles would stack, so the drop is undone and the handler
                            ' returns before the counter update.
                            If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then
                                triangle55_5.Enabled = True
                                triangle55_5.Top = triangle55_2.Top
                                triangle55_5.Left = triangle55_2.Left
                                triangle55_5.Enabled = True

                                Exit Sub
                            End If


                        End If
                    End If
                Next

            Next
        Next

        'creation de l'addition multiplication
        If trg1 = 1 Then
            ' One calculseul window per successful drop. Its labels are filled after Show(), so
            ' they change while the window is already visible.
            Dim aff2 As New calculseul
            aff2.Show()
            ' operation picks the arithmetic. 1 keeps neighbour-then-own order with "+". 2 and 4
            ' put the larger number first. 3 orders the pair at random with "x". Any other value
            ' leaves signe1 and the operands as calculseul's defaults.
            If operation = 1 Then

                aff2.chiffre1.Text = chiffre2d
                aff2.chiffre2.Text = chiffre1g
                aff2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger first keeps the difference from going below zero. Example: chiffre2d = 3
                ' and chiffre1g = 8 shows 8 - 3. When both are equal, the Else branch shows
                ' chiffre1g first, which gives the same text.
                If chiffre2d > chiffre1g Then
                    aff2.chiffre1.Text = chiffre2d
                    aff2.chiffre2.Text = chiffre1g
                Else
                    aff2.chiffre1.Text = chiffre1g
                    aff2.chiffre2.Text = chiffre2d
                End If
                aff2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. That number picks which operand is shown first.
                ' Randomize() reseeds from the timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    aff2.chiffre1.Text = chiffre2d
                    aff2.chiffre2.Text = chiffre1g
                Else
                    aff2.chiffre1.Text = chiffre1g
                    aff2.chiffre2.Text = chiffre2d
                End If
                aff2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    aff2.chiffre1.Text = chiffre2d
                    aff2.chiffre2.Text = chiffre1g
                Else
                    aff2.chiffre1.Text = chiffre1g
                    aff2.chiffre2.Text = chiffre2d
                End If
                aff2.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's number with this tile's chiffre1d. It is
            ' filled only when trd1 was set above.
            If trd1 = 1 Then
                If operation = 1 Then

                    aff2.chiffre3.Text = chiffre3g
                    aff2.chiffre4.Text = chiffre1d
                    aff2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        aff2.chiffre3.Text = chiffre3g
                        aff2.chiffre4.Text = chiffre1d
                    Else
                        aff2.chiffre3.Text = chiffre1d
                        aff2.chiffre4.Text = chiffre3g
                    End If
                    aff2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        aff2.chiffre3.Text = chiffre3g
                        aff2.chiffre4.Text = chiffre1d
                    Else
                        aff2.chiffre3.Text = chiffre1d
                        aff2.chiffre4.Text = chiffre3g
                    End If
                    aff2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        aff2.chiffre3.Text = chiffre3g
                        aff2.chiffre4.Text = chiffre1d
                    Else
                        aff2.chiffre3.Text = chiffre1d
                        aff2.chiffre4.Text = chiffre3g
                    End If
                    aff2.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the lower tile's number with chiffre1b, following the same
            ' operation rules as the first row.
            If trh1 = 1 Then
                If operation = 1 Then

                    aff2.chiffre5.Text = chiffre4h
                    aff2.chiffre6.Text = chiffre1b
                    aff2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        aff2.chiffre5.Text = chiffre4h
                        aff2.chiffre6.Text = chiffre1b
                    Else
                        aff2.chiffre5.Text = chiffre1b
                        aff2.chiffre6.Text = chiffre4h
                    End If

                    aff2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        aff2.chiffre5.Text = chiffre4h
                        aff2.chiffre6.Text = chiffre1b
                    Else
                        aff2.chiffre5.Text = chiffre1b
                        aff2.chiffre6.Text = chiffre4h
                    End If
                    aff2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        aff2.chiffre5.Text = chiffre4h
                        aff2.chiffre6.Text = chiffre1b
                    Else
                        aff2.chiffre5.Text = chiffre1b
                        aff2.chiffre6.Text = chiffre4h
                    End If
                    aff2.signe3.Text = ":"

                End If
            End If
            ' Rows with no matching neighbour show "/" in both operands and the result. Their
            ' result box is disabled so it cannot be filled.
            If trd1 = 0 Then
                aff2.chiffre3.Text = "/" : aff2.chiffre4.Text = "/" : aff2.resultat2.Text = "/" : aff2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                aff2.chiffre5.Text = "/" : aff2.chiffre6.Text = "/" : aff2.resultat3.Text = "/" : aff2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither the second nor the third row is used,
            ' which leaves a single operation.
            If trd1 = 0 And trh1 = 0 Then
                aff2.total.Text = "/" : aff2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" in
            ' front of both operands. Rows left as "/" are not prefixed.
            If chiffremultiple = 1 Then
                aff2.m1.Text = nombrechiffre & " x"
                aff2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    aff2.m3.Text = nombrechiffre & " x"
                    aff2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    aff2.m5.Text = nombrechiffre & " x"
                    aff2.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If
        ' The right-neighbour attempt runs only when no left anchor matched. It mirrors the first
        ' branch, with the anchor 30 pixels to the right of the dropped tile.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same placed-and-above-the-base filter as the first branch. Here
                            ' the anchor's "g" edge is the one that touches.
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window is centred on ctrl.Left - 30. Example: anchor at Left
                                ' 200 and tile dropped at Left 165 gives 165 - 170 = -5, so it
                                ' snaps to Left 170. This snap also requires Top within ±10 of the
                                ' anchor.
                                If triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10 And (triangle55_5.Left) - (ctrl.Left - 30) <= 10 And (triangle55_5.Left) - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle55_5.Top = ctrl.Top
                                        triangle55_5.Left = ctrl.Left - 30
                                        triangle55_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After snapping, the tile's other horizontal side is checked: a placed tile exactly
            ' 30 pixels to its left, with its "d" edge colour 3 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact grid equality, as in the first branch. A tile there
                                    ' with any other colour undoes the drop and re-enables the
                                    ' tile.
                                    If (triangle55_5.Left - 30) = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The lower neighbour check is the same as in the first branch. It writes the same
            ' chiffre4h field and sets trh2 instead of trh1.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' A tile 53 pixels below with any colour from 1 to 4 on its
                                    ' "h" edge is accepted.
                                    If (triangle55_5.Top + 53 = ctrl3.Top) And triangle55_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same overlap guard as before. It is placed after the neighbour checks, so a drop can
            ' pass every colour test and still be undone here.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then

                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next
            Next

            'creation de l'addition multiplication
            If trg2 = 1 Then
                ' Fills the window with the right-anchor numbers. The first row pairs chiffre2g
                ' with chiffre1d, and the second row pairs chiffre3d with chiffre1g. The sides are
                ' swapped compared with the first branch because the neighbours are mirrored.
                Dim aff2 As New calculseul
                aff2.Show()
                If operation = 1 Then

                    aff2.chiffre1.Text = chiffre2g
                    aff2.chiffre2.Text = chiffre1d
                    aff2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule as above. Example: chiffre2g = 7 and chiffre1d = 5
                    ' shows 7 - 5.
                    If chiffre2g > chiffre1d Then
                        aff2.chiffre1.Text = chiffre2g
                        aff2.chiffre2.Text = chiffre1d
                    Else
                        aff2.chiffre1.Text = chiffre1d
                        aff2.chiffre2.Text = chiffre2g
                    End If
                    aff2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        aff2.chiffre1.Text = chiffre2g
                        aff2.chiffre2.Text = chiffre1d
                    Else
                        aff2.chiffre1.Text = chiffre1d
                        aff2.chiffre2.Text = chiffre2g
                    End If
                    aff2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        aff2.chiffre1.Text = chiffre2g
                        aff2.chiffre2.Text = chiffre1d
                    Else
                        aff2.chiffre1.Text = chiffre1d
                        aff2.chiffre2.Text = chiffre2g
                    End If
                    aff2.signe1.Text = ":"

                End If
                ' The second row appears only when the left neighbour matched. It uses the
                ' opposite own-edge value, chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then

                        aff2.chiffre3.Text = chiffre3d
                        aff2.chiffre4.Text = chiffre1g
                        aff2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = ":"

                    End If
                End If

                ' The third row is identical to the first branch's, driven by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then

                        aff2.chiffre5.Text = chiffre4h
                        aff2.chiffre6.Text = chiffre1b
                        aff2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If

                        aff2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If
                        aff2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If
                        aff2.signe3.Text = ":"

                    End If
                End If
                ' Same "/" convention for unused rows, based on the second flag set.
                If trd2 = 0 Then
                    aff2.chiffre3.Text = "/" : aff2.chiffre4.Text = "/" : aff2.resultat2.Text = "/" : aff2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    aff2.chiffre5.Text = "/" : aff2.chiffre6.Text = "/" : aff2.resultat3.Text = "/" : aff2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    aff2.total.Text = "/" : aff2.total.Enabled = False
                End If
                ' Same optional nombrechiffre prefixes, limited to the rows this branch filled.
                If chiffremultiple = 1 Then
                    aff2.m1.Text = nombrechiffre & " x"
                    aff2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        aff2.m3.Text = nombrechiffre & " x"
                        aff2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        aff2.m5.Text = nombrechiffre & " x"
                        aff2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' The below-anchor attempt runs only if neither horizontal attempt matched. It places the
        ' dropped tile above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' triangle55_5.Top - ctrl.Top + 53 measures the offset from the
                                ' slot 53 pixels above the anchor. Example: anchor Top 300 and
                                ' tile Top 250 gives 250 - 300 + 53 = 3, which is within ±10, so
                                ' the tile snaps to Top 247. Left must be within ±10 of the
                                ' anchor's Left.
                                If triangle55_5.Top - ctrl.Top + 53 <= 10 And triangle55_5.Top - ctrl.Top + 53 >= -10 And (triangle55_5.Left) - ctrl.Left <= 10 And (triangle55_5.Left) - ctrl.Left >= -10 Then
                                    ' The anchor's "h" edge accepts colours 1 to 4. Its number
                                    ' becomes chiffre2h, and the tile snaps to ctrl.Top - 53 on
                                    ' the same Left.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping to exact grid coordinates is what lets the
                                        ' neighbour scans below use exact equality.
                                        triangle55_5.Top = ctrl.Top - 53
                                        triangle55_5.Left = ctrl.Left
                                        triangle55_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Checks the left side of the newly placed tile: a tile at Left - 30 on the same row
            ' with "d" colour 3 or 4 fills chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The same exact-position rule as the other neighbour scans. A
                                    ' wrong colour undoes the drop and re-enables the tile.
                                    If (triangle55_5.Left - 30) = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Checks the right side, at Left + 30 with "g" colour 2 or 4. A match stores chiffre3g
            ' and sets the same trd3 flag as the left-side check.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Either side can set trd3 on its own. No flag records which
                                    ' side matched.
                                    If (triangle55_5.Left + 30 = ctrl3.Left) And triangle55_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' trh3 is not set anywhere in this branch, so the
                                            ' window below always shows its third row as "/".
                                            trd3 = 1
                                        Else
                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' The final overlap guard for the below-anchor case. It works as in the other
            ' branches.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left And ctrl4.Name <> "triangle55_5" Then

                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True

                                    Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next
            Next

            'creation de l'addition multiplication
            If trg3 = 1 Then
                ' The first row pairs chiffre2h with this tile's chiffre1b.
                Dim aff2 As New calculseul
                aff2.Show()
                If operation = 1 Then

                    ' The operand choice follows the same operation codes as the other two
                    ' windows.
                    aff2.chiffre1.Text = chiffre2h
                    aff2.chiffre2.Text = chiffre1b
                    aff2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        aff2.chiffre1.Text = chiffre2h
                        aff2.chiffre2.Text = chiffre1b
                    Else
                        aff2.chiffre1.Text = chiffre1b
                        aff2.chiffre2.Text = chiffre2h
                    End If
                    aff2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        aff2.chiffre1.Text = chiffre2h
                        aff2.chiffre2.Text = chiffre1b
                    Else
                        aff2.chiffre1.Text = chiffre1b
                        aff2.chiffre2.Text = chiffre2h
                    End If
                    aff2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        aff2.chiffre1.Text = chiffre2h
                        aff2.chiffre2.Text = chiffre1b
                    Else
                        aff2.chiffre1.Text = chiffre1b
                        aff2.chiffre2.Text = chiffre2h
                    End If
                    aff2.signe1.Text = ":"

                End If
                ' The second row reads chiffre3d and chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        aff2.chiffre3.Text = chiffre3d
                        aff2.chiffre4.Text = chiffre1g
                        aff2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            aff2.chiffre3.Text = chiffre3d
                            aff2.chiffre4.Text = chiffre1g
                        Else
                            aff2.chiffre3.Text = chiffre1g
                            aff2.chiffre4.Text = chiffre3d
                        End If
                        aff2.signe2.Text = ":"

                    End If
                End If

                ' Because trh3 stays 0, this block does not run here. The row is blanked by the
                ' check below.
                If trh3 = 1 Then
                    If operation = 1 Then

                        aff2.chiffre5.Text = chiffre4h
                        aff2.chiffre6.Text = chiffre1b
                        aff2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If

                        aff2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If
                        aff2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            aff2.chiffre5.Text = chiffre4h
                            aff2.chiffre6.Text = chiffre1b
                        Else
                            aff2.chiffre5.Text = chiffre1b
                            aff2.chiffre6.Text = chiffre4h
                        End If
                        aff2.signe3.Text = ":"

                    End If
                End If
                ' With trh3 always 0, the total box is disabled whenever trd3 is also 0.
                If trd3 = 0 Then
                    aff2.chiffre3.Text = "/" : aff2.chiffre4.Text = "/" : aff2.resultat2.Text = "/" : aff2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    aff2.chiffre5.Text = "/" : aff2.chiffre6.Text = "/" : aff2.resultat3.Text = "/" : aff2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    aff2.total.Text = "/" : aff2.total.Enabled = False
                End If
                ' Only m1 to m4 can receive the prefix here, since trh3 is never 1.
                If chiffremultiple = 1 Then
                    aff2.m1.Text = nombrechiffre & " x"
                    aff2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        aff2.m3.Text = nombrechiffre & " x"
                        aff2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        aff2.m5.Text = nombrechiffre & " x"
                        aff2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        'compteur triangle
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Reached only when no early return fired, so each counted drop passed every colour
            ' check and the overlap check. compteur shows the running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was close enough in any of the three attempts. The tile goes back to
        ' triangle55_2's coordinates without opening a window.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_5.Top = triangle55_2.Top
            triangle55_5.Left = triangle55_2.Left

        End If

    End Sub

End Class
