' Handles the release of a dragged triangular tile on a board panel. On release the tile is
' snapped against an already placed tile it lies within ten pixels of, and its touching neighbours
' are checked by colour, so the tile is either fixed in place or sent back to the position of
' triangle29_2. Placement is tried in a fixed order: first with the anchor tile on its left, then
' on its right, then below it, and a later case runs only when every earlier one found no anchor.
' In the chosen case, each touching edge yields a pair of numbers that is written into a new
' calculseul window, using the operator picked by the shared operation field. Before each call to
' couleur_triangle or chiffrage, the handler sets the class field couleur1 or chiffre, and it
' reads couleur, chiffreg, chiffred or chiffreh right after, so those fields only carry a value
' between one call and the next read.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' There are two outcomes. The tile is fixed: it is disabled, moved to an exact aligned
    ''' position, counted in compteur, and a calculseul window opens. Otherwise it is returned to
    ''' triangle29_2's position. Every rejection found during a scan leaves the handler at once, so
    ''' no window opens and the counter is not touched.
    ''' </summary>
    Private Sub triangle29_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_5.MouseUpEvent
        ' One calculseul window is built for each placement case: w when the anchor is on the
        ' left, x when it is on the right, y when it is below. The cases are tried only while no
        ' earlier one succeeded, so at most one window is created for each release.
        Dim w As calculseul
        Dim y As calculseul
        Dim x As calculseul


        ' The control reports the button as 1 for left and 2 for right. A right click hides this
        ' tile and shows triangle29_6 in front, and the rest of the handler does not run on
        ' triangle29_5.
        If e.button = 2 Then
            triangle29_5.Visible = False
            triangle29_6.Visible = True
            triangle29_6.BringToFront()
            Exit Sub
        End If
        ' A left-button release clears the class field _mouseDown. Other button values reaching
        ' this point leave it as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which placement case found its anchor. The trd flags record a
        ' side neighbour and the trh flags record a neighbour underneath. They are class fields,
        ' so they must be cleared on every release; otherwise a previous drop's flags would add
        ' rows to this drop's window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its left (g), right (d) and bottom (b) edges.
        ' Every neighbour value found below is paired with the own edge it touches: a right-side
        ' neighbour with chiffre1d, a left-side one with chiffre1g, and one underneath with
        ' chiffre1b.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1b = 7

        ' Case 1 looks for an anchor to the left. The anchor names built here are triangleA_B with
        ' A from 1 to 61 and B in 2, 4 or 6, so only even-suffixed tiles can serve as anchors. For
        ' each of the 183 names the whole Panel1.Controls collection is walked, so one scan costs
        ' 183 times the number of controls on the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because disabling is how this handler
                        ' marks a tile as placed (see the snap below). Controls whose Top is not
                        ' above socle1.Top minus one tile height are skipped as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the leading "triangle", so "triangle12_4"
                            ' becomes "coul12_4d". The final letter selects which edge of that
                            ' tile is looked up, matching the side that touches this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 already set, and couleur is
                            ' read afterwards. The call happens before the distance test, so
                            ' couleur always belongs to the control currently being tested.
                            couleur_triangle()

                            ' The target spot is directly right of the anchor, at (ctrl.Left + 30,
                            ' ctrl.Top), and both offsets must fall within plus or minus 10
                            ' pixels. For example, with the anchor at Left 200 and Top 100 and the
                            ' tile dropped at Left 236 and Top 95, the offsets are 6 and -5, so
                            ' the drop is accepted and the tile moves to Left 230, Top 100.
                            If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left + 30) <= 10 And triangle29_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' On an anchor's d edge, colour codes 3 or 4 are accepted.
                                ' Throughout the handler, 4 is accepted on every side, while 1
                                ' pairs with g edges, 2 with h edges and 3 with d edges.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same coded name as the colour lookup,
                                    ' and its result for a d edge is read from chiffred. It
                                    ' becomes the first operand of row 1 in window w.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle29_5.Top = ctrl.Top
                                    triangle29_5.Left = ctrl.Left + 30
                                    ' The exact snap makes the later neighbour tests, which use
                                    ' exact equality, line up with the anchor's grid. Disabling
                                    ' the tile marks it as placed for the scans here, which only
                                    ' consider disabled controls.
                                    triangle29_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch with the anchor sends the tile back to
                                    ' triangle29_2's position and stops. The tile has not been
                                    ' disabled on this path, so it stays draggable.
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Neighbours are looked up only after an anchor was found, with no tolerance and no socle1
        ' filter. This works because the snap has just set the tile's position exactly.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The right-side neighbour must sit exactly 30 pixels to the right
                                ' at the same Top. For example, a tile at Left 230 needs a
                                ' neighbour at Left 260.
                                If triangle29_5.Left + 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then

                                    ' The neighbour's g edge touches this tile's d edge and
                                    ' accepts colour codes 1 or 4. The number is kept in chiffre3g
                                    ' for row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here comes after the snap had already
                                        ' disabled the tile, so the tile is re-enabled as well as
                                        ' moved back. This lets it be dragged again.
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The neighbour underneath is looked up only when an anchor exists. Its h edge is paired
        ' with this tile's bottom edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' The neighbour underneath must be exactly 53 pixels lower in the
                                ' same column. For example, a tile at Top 100 and Left 230 needs
                                ' one at Top 153 and Left 230.
                                If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        triangle29_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check scans odd-suffixed names (1, 3, 5) for a placed tile at exactly the
        ' same spot, which would mean two tiles stacked on one place. On a hit, the tile is
        ' returned and the handler exits before any window or counter update. The name test is
        ' needed because triangle29_5 is itself odd-suffixed and, once disabled by the snap, would
        ' otherwise match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then 'triangle tournant
                                triangle29_5.Enabled = True
                                triangle29_5.Top = triangle29_2.Top
                                triangle29_5.Left = triangle29_2.Left
                                triangle29_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next


        ' Window w is filled only for case 1. Row 1 pairs the anchor's d value with this tile's g
        ' value, and rows 2 and 3 are filled only when their neighbour flag is set.
        If trg1 = 1 Then
            w = New calculseul
            w.Show()
            ' With operation 1 (addition), the neighbour's number is shown first and this tile's
            ' own number second.
            If operation = 1 Then
                w.chiffre1.Text = chiffre2d
                w.chiffre2.Text = chiffre1g
                w.signe1.Text = "+"
            Else
                ' With operation 2 (subtraction), the larger value goes first so the difference is
                ' never negative. For example, chiffre2d 5 against chiffre1g 3 gives 5 - 3, and
                ' chiffre2d 2 gives 3 - 2. On a tie, the else branch puts the own value first.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        w.chiffre1.Text = chiffre2d
                        w.chiffre2.Text = chiffre1g
                    Else
                        w.chiffre1.Text = chiffre1g
                        w.chiffre2.Text = chiffre2d
                    End If
                    w.signe1.Text = "-"
                Else
                    If operation = 3 Then

                        ' Randomize reseeds the generator from the system timer. Rnd returns a
                        ' value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and
                        ' the operand order of the multiplication is picked at random.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            w.chiffre1.Text = chiffre2d
                            w.chiffre2.Text = chiffre1g
                        Else
                            w.chiffre1.Text = chiffre1g
                            w.chiffre2.Text = chiffre2d
                        End If

                        w.signe1.Text = "x"
                    Else
                        ' With operation 4 (division), the larger value is again placed first, so
                        ' the dividend is never smaller than the divisor. If operation is none of
                        ' 1 to 4, row 1 is left with whatever the window already shows.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                w.chiffre1.Text = chiffre2d
                                w.chiffre2.Text = chiffre1g
                            Else
                                w.chiffre1.Text = chiffre1g
                                w.chiffre2.Text = chiffre2d
                            End If
                            w.signe1.Text = ":"
                        End If
                    End If
                End If

            End If
            ' Row 2 pairs the right-side neighbour's g value with this tile's own d value, using
            ' the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    w.chiffre3.Text = chiffre3g
                    w.chiffre4.Text = chiffre1d
                    w.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            w.chiffre3.Text = chiffre3g
                            w.chiffre4.Text = chiffre1d
                        Else
                            w.chiffre3.Text = chiffre1d
                            w.chiffre4.Text = chiffre3g
                        End If
                        w.signe2.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                w.chiffre3.Text = chiffre3g
                                w.chiffre4.Text = chiffre1d
                            Else
                                w.chiffre3.Text = chiffre1d
                                w.chiffre4.Text = chiffre3g
                            End If

                            w.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    w.chiffre3.Text = chiffre3g
                                    w.chiffre4.Text = chiffre1d
                                Else
                                    w.chiffre3.Text = chiffre1d
                                    w.chiffre4.Text = chiffre3g
                                End If
                                w.signe2.Text = ":"
                            End If
                        End If
                    End If

                End If
            End If
            ' Row 3 pairs the neighbour underneath, through chiffre4h, with this tile's bottom
            ' value chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    w.chiffre5.Text = chiffre4h
                    w.chiffre6.Text = chiffre1b
                    w.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b
                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = "-"
                    Else
                        If operation = 3 Then

                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                w.chiffre5.Text = chiffre4h
                                w.chiffre6.Text = chiffre1b
                            Else
                                w.chiffre5.Text = chiffre1b
                                w.chiffre6.Text = chiffre4h
                            End If

                            w.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    w.chiffre5.Text = chiffre4h
                                    w.chiffre6.Text = chiffre1b
                                Else
                                    w.chiffre5.Text = chiffre1b
                                    w.chiffre6.Text = chiffre4h
                                End If
                                w.signe3.Text = ":"
                            End If
                        End If
                    End If

                End If
            End If
            ' A row without a neighbour shows "/" in all three of its boxes, and its answer box is
            ' disabled so only active rows can be answered.
            If trd1 = 0 Then
                w.chiffre3.Text = "/"
                w.chiffre4.Text = "/"
                w.resultat2.Text = "/"
                w.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                w.chiffre5.Text = "/"
                w.chiffre6.Text = "/"
                w.resultat3.Text = "/"
                w.resultat3.Enabled = False
            End If

            ' total is disabled only when row 1 is the single active row.
            If trd1 = 0 And trh1 = 0 Then
                w.total.Text = "/"
                w.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the row labels are prefixed with nombrechiffre followed
            ' by " x". Only the rows actually in use get the prefix, and row 1 is always in use in
            ' this branch.
            If chiffremultiple = 1 Then
                w.m1.Text = nombrechiffre & " x"
                w.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    w.m3.Text = nombrechiffre & " x"
                    w.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    w.m5.Text = nombrechiffre & " x"
                    w.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Case 2 looks for an anchor to the right. It is tried only if case 1 found no anchor, and
        ' it scans the same even-suffixed names with the same socle1 filter.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is directly left of the anchor, at (ctrl.Left -
                                ' 30, ctrl.Top). For example, an anchor at Left 200 accepts a drop
                                ' whose Left lies between 160 and 180, and the tile then snaps to
                                ' Left 170.
                                If triangle29_5.Top - ctrl.Top <= 10 And triangle29_5.Top - ctrl.Top >= -10 And triangle29_5.Left - (ctrl.Left - 30) <= 10 And triangle29_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g edge touches this tile's right side and
                                    ' accepts colour codes 1 or 4. Its number goes into chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_5.Top = ctrl.Top
                                        triangle29_5.Left = ctrl.Left - 30
                                        triangle29_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, recording that the tile
                                        ' was placed to the left of its anchor.
                                        gauche = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In case 2, the side neighbour is looked for on the far left, exactly 30 pixels left
            ' of the tile. Its d edge touches this tile's g edge and accepts colour codes 3 or 4.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in case 1, a mismatch after the snap re-enables
                                            ' the tile before returning it, undoing the placement.
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour underneath is checked exactly as in case 1. It writes the shared
            ' chiffre4h field and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle29_5.Top + 53 = ctrl3.Top And triangle29_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap test is repeated for case 2. It runs whether or not an anchor was
            ' found.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then 'triangle tournant
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Window x is filled only for case 2. Row 1 pairs the anchor's g value with this
            ' tile's own d value.
            If trg2 = 1 Then
                x = New calculseul
                x.Show()
                If operation = 1 Then
                    x.chiffre1.Text = chiffre2g
                    x.chiffre2.Text = chiffre1d
                    x.signe1.Text = "+"
                Else
                    ' Subtraction and division place the larger value first, and on a tie the own
                    ' value chiffre1d comes first.
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            x.chiffre1.Text = chiffre2g
                            x.chiffre2.Text = chiffre1d
                        Else
                            x.chiffre1.Text = chiffre1d
                            x.chiffre2.Text = chiffre2g
                        End If
                        x.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                x.chiffre1.Text = chiffre2g
                                x.chiffre2.Text = chiffre1d
                            Else
                                x.chiffre1.Text = chiffre1d
                                x.chiffre2.Text = chiffre2g
                            End If

                            x.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    x.chiffre1.Text = chiffre2g
                                    x.chiffre2.Text = chiffre1d
                                Else
                                    x.chiffre1.Text = chiffre1d
                                    x.chiffre2.Text = chiffre2g
                                End If
                                x.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d value with this tile's own g value.
                If trd2 = 1 Then


                    If operation = 1 Then
                        x.chiffre3.Text = chiffre3d
                        x.chiffre4.Text = chiffre1g
                        x.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                x.chiffre3.Text = chiffre3d
                                x.chiffre4.Text = chiffre1g
                            Else
                                x.chiffre3.Text = chiffre1g
                                x.chiffre4.Text = chiffre3d
                            End If
                            x.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    x.chiffre3.Text = chiffre3d
                                    x.chiffre4.Text = chiffre1g
                                Else
                                    x.chiffre3.Text = chiffre1g
                                    x.chiffre4.Text = chiffre3d
                                End If

                                x.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        x.chiffre3.Text = chiffre3d
                                        x.chiffre4.Text = chiffre1g
                                    Else
                                        x.chiffre3.Text = chiffre1g
                                        x.chiffre4.Text = chiffre3d
                                    End If
                                    x.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If
                End If
                ' Row 3 is built the same way as in window w, from chiffre4h and chiffre1b.
                If trh2 = 1 Then


                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4h
                        x.chiffre6.Text = chiffre1b
                        x.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                x.chiffre5.Text = chiffre4h
                                x.chiffre6.Text = chiffre1b
                            Else
                                x.chiffre5.Text = chiffre1b
                                x.chiffre6.Text = chiffre4h
                            End If
                            x.signe3.Text = "-"
                        Else
                            If operation = 3 Then


                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    x.chiffre5.Text = chiffre4h
                                    x.chiffre6.Text = chiffre1b
                                Else
                                    x.chiffre5.Text = chiffre1b
                                    x.chiffre6.Text = chiffre4h
                                End If

                                x.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        x.chiffre5.Text = chiffre4h
                                        x.chiffre6.Text = chiffre1b
                                    Else
                                        x.chiffre5.Text = chiffre1b
                                        x.chiffre6.Text = chiffre4h
                                    End If
                                    x.signe3.Text = ":"
                                End If
                            End If

                        End If

                    End If
                End If
                ' Rows without a neighbour are shown as "/" and their answer boxes are disabled,
                ' as in window w.
                If trd2 = 0 Then
                    x.chiffre3.Text = "/"
                    x.chiffre4.Text = "/"
                    x.resultat2.Text = "/"
                    x.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x.chiffre5.Text = "/"
                    x.chiffre6.Text = "/"
                    x.resultat3.Text = "/"
                    x.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    x.total.Text = "/"
                    x.total.Enabled = False
                End If
                ' The label prefixes follow the same rule as in window w, applied only to the rows
                ' in use.
                If chiffremultiple = 1 Then
                    x.m1.Text = nombrechiffre & " x"
                    x.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        x.m3.Text = nombrechiffre & " x"
                        x.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        x.m5.Text = nombrechiffre & " x"
                        x.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Case 3 tries to place the tile directly above an anchor. It runs only when neither side
        ' case found one.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The tile's target Top is ctrl.Top - 53, and the expression
                                ' measures the offset from it. For example, an anchor at Top 300
                                ' and a drop at Top 250 give 250 - 300 + 53 = 3, which is
                                ' accepted, and the tile snaps to Top 247. Left must be within 10
                                ' pixels of the anchor's Left.
                                If triangle29_5.Top - ctrl.Top + 53 <= 10 And triangle29_5.Top - ctrl.Top + 53 >= -10 And triangle29_5.Left - ctrl.Left <= 10 And triangle29_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's h edge touches this tile's bottom edge and
                                    ' accepts colour codes 2 or 4. Its number goes into chiffre2h
                                    ' for row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile moves to 53 pixels above the anchor, in the
                                        ' same column.
                                        triangle29_5.Top = ctrl.Top - 53
                                        triangle29_5.Left = ctrl.Left
                                        triangle29_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_5.Top = triangle29_2.Top
                                        triangle29_5.Left = triangle29_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour, exactly 30 pixels to the left, is checked on its d edge with
            ' colour codes 3 or 4. Its number goes into chiffre3d.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle29_5.Left - 30 = ctrl2.Left And triangle29_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour, exactly 30 pixels to the right, is checked on its g edge with
            ' colour codes 1 or 4. Its number is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle29_5.Left + 30 = ctrl3.Left And triangle29_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle29_5.Top = triangle29_2.Top
                                            triangle29_5.Left = triangle29_2.Left
                                            triangle29_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same overlap test is repeated for case 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle29_5.Top = ctrl4.Top And triangle29_5.Left = ctrl4.Left And ctrl4.Name <> "triangle29_5" Then 'triangle tournant
                                    triangle29_5.Enabled = True
                                    triangle29_5.Top = triangle29_2.Top
                                    triangle29_5.Left = triangle29_2.Left
                                    triangle29_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window y is filled only for case 3. Row 1 pairs the anchor's h value with this
            ' tile's own bottom value.
            If trg3 = 1 Then
                y = New calculseul
                y.Show()
                If operation = 1 Then
                    y.chiffre1.Text = chiffre2h
                    y.chiffre2.Text = chiffre1b
                    y.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            y.chiffre1.Text = chiffre2h
                            y.chiffre2.Text = chiffre1b
                        Else
                            y.chiffre1.Text = chiffre1b
                            y.chiffre2.Text = chiffre2h
                        End If
                        y.signe1.Text = "-"
                    Else
                        If operation = 3 Then


                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                y.chiffre1.Text = chiffre2h
                                y.chiffre2.Text = chiffre1b
                            Else
                                y.chiffre1.Text = chiffre1b
                                y.chiffre2.Text = chiffre2h
                            End If

                            y.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    y.chiffre1.Text = chiffre2h
                                    y.chiffre2.Text = chiffre1b
                                Else
                                    y.chiffre1.Text = chiffre1b
                                    y.chiffre2.Text = chiffre2h
                                End If
                                y.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's d value with this tile's own g value.
                If trd3 = 1 Then


                    If operation = 1 Then
                        y.chiffre3.Text = chiffre3d
                        y.chiffre4.Text = chiffre1g
                        y.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                y.chiffre3.Text = chiffre3d
                                y.chiffre4.Text = chiffre1g
                            Else
                                y.chiffre3.Text = chiffre1g
                                y.chiffre4.Text = chiffre3d
                            End If
                            y.signe2.Text = "-"
                        Else
                            If operation = 3 Then


                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    y.chiffre3.Text = chiffre3d
                                    y.chiffre4.Text = chiffre1g
                                Else
                                    y.chiffre3.Text = chiffre1g
                                    y.chiffre4.Text = chiffre3d
                                End If

                                y.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        y.chiffre3.Text = chiffre3d
                                        y.chiffre4.Text = chiffre1g
                                    Else
                                        y.chiffre3.Text = chiffre1g
                                        y.chiffre4.Text = chiffre3d
                                    End If
                                    y.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If
                End If
                If trh3 = 1 Then


                    If operation = 1 Then
                        y.chiffre5.Text = chiffre4h
                        y.chiffre6.Text = chiffre1b
                        y.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                y.chiffre5.Text = chiffre4h
                                y.chiffre6.Text = chiffre1b
                            Else
                                y.chiffre5.Text = chiffre1b
                                y.chiffre6.Text = chiffre4h
                            End If
                            y.signe3.Text = "-"
                        Else
                            If operation = 3 Then


                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    y.chiffre5.Text = chiffre4h
                                    y.chiffre6.Text = chiffre1b
                                Else
                                    y.chiffre5.Text = chiffre1b
                                    y.chiffre6.Text = chiffre4h
                                End If

                                y.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        y.chiffre5.Text = chiffre4h
                                        y.chiffre6.Text = chiffre1b
                                    Else
                                        y.chiffre5.Text = chiffre1b
                                        y.chiffre6.Text = chiffre4h
                                    End If
                                    y.signe3.Text = ":"
                                End If
                            End If
                        End If

                    End If
                End If
                ' Rows without their flag are shown as "/" and their answer boxes are disabled, as
                ' in the other windows.
                If trd3 = 0 Then
                    y.chiffre3.Text = "/"
                    y.chiffre4.Text = "/"
                    y.resultat2.Text = "/"
                    y.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    y.chiffre5.Text = "/"
                    y.chiffre6.Text = "/"
                    y.resultat3.Text = "/"
                    y.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    y.total.Text = "/"
                    y.total.Enabled = False
                End If
                ' The label prefixes follow the same rule as in windows w and x.
                If chiffremultiple = 1 Then
                    y.m1.Text = nombrechiffre & " x"
                    y.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        y.m3.Text = nombrechiffre & " x"
                        y.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        y.m5.Text = nombrechiffre & " x"
                        y.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The counter goes up once for each accepted placement, whichever case accepted it. The
        ' integer is turned into text when it is assigned to compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no case found an anchor, the tile goes back to triangle29_2's position. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_5.Top = triangle29_2.Top
            triangle29_5.Left = triangle29_2.Left
        End If
    End Sub


End Class
