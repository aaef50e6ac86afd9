' Handles the mouse release on a draggable triangle tile and decides whether it can snap next to a
' tile already fixed on Panel1. If it snaps, the handler opens a calculseul window holding the
' sums to solve. The tile carries three edge values, chiffre1g, chiffre1d and chiffre1h. Three
' placements are tried in order: to the right of a fixed tile, to its left, then 53 px below it.
' Each placement is gated by a colour code that couleur_triangle leaves in couleur, and reads the
' touching edge's number through chiffrage; both are driven by the shared couleur1 and chiffre
' strings. Any rejected drop sends the tile back to triangle60_1's position and leaves the
' handler; an accepted drop increments the placed-tile counter.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Media
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' trg1, trg2 and trg3 record which of the three placements succeeded; the trd and trh flags
    ''' record whether a second and third edge of the tile also touch a fixed tile. Together they
    ''' decide how many rows of the calculseul window are filled.
    ''' </summary>
    Private Sub triangle60_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_2.MouseUpEvent
        ' Button 2 is the right button. It swaps this tile for triangle60_3 and brings that one to
        ' the front, and the rest of the handler does not run on triangle60_2.
        If e.button = 2 Then
            triangle60_2.Visible = False
            triangle60_3.Visible = True
            triangle60_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a button value other than 1 or 2 still runs the
        ' placement logic without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are form-level state, so they are zeroed on every release; otherwise a
        ' success from an earlier drop would make the later If trg1 = 1 blocks fire for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The tile's own edge values. Each is later paired with the number on the neighbour edge
        ' it touches: chiffre1g with a neighbour's d edge, chiffre1d with a g edge, and chiffre1h
        ' with a b edge.
        chiffre1g = 5
        chiffre1d = 7
        chiffre1h = 2

        ' First placement: the tile to the right of a fixed tile. The loops build every name from
        ' triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only, and compare each one
        ' against every control in Panel1. Tiles with even suffixes are never snap targets here;
        ' they are only checked for overlap later.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a fixed tile. The height test allows snapping only
                        ' while the dragged tile's Top is above socle1's Top by more than
                        ' triangle1_1's height. For example, if socle1.Top were 500 and the height
                        ' 50, Top would have to be below 450.
                        If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix, so
                            ' "triangle12_3" becomes "coul12_3d". The final letter selects which
                            ' edge of the fixed tile is looked up; here it is d, the edge that
                            ' faces a tile placed on its right.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle reads couleur1 and leaves its answer in couleur. It
                            ' runs for every fixed tile, but couleur is only tested when the
                            ' position also matches.
                            couleur_triangle()
                            ' Snap window: the tile must lie within 10 px in both directions of
                            ' the slot at (ctrl.Left + 30, ctrl.Top). Example: a fixed tile at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 give 137 − 130 = 7
                            ' and 195 − 200 = −5, so the tile snaps to Left 130, Top 200.
                            If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And triangle60_2.Left - (ctrl.Left + 30) <= 10 And triangle60_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 2 and 4 accept a neighbour on this side. Any other
                                ' code inside the window rejects the drop at once, even if a fixed
                                ' tile later in the loop would have accepted it.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads chiffre and, for a d edge, leaves the value
                                    ' in chiffred. It is copied to chiffre2d before any later
                                    ' chiffrage call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour and overlap
                                    ' checks below use plain equality instead of a tolerance. The
                                    ' loop does not stop after a match, so the remaining
                                    ' comparisons in this scan use the snapped position.
                                    triangle60_2.Top = ctrl.Top
                                    triangle60_2.Left = ctrl.Left + 30
                                    ' Disabling the tile gives it the same "fixed" marker the
                                    ' scans look for on other placed tiles.
                                    triangle60_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected: the tile returns to triangle60_1's spot and
                                    ' nothing else runs, so the counter does not change and no
                                    ' calculseul window opens.
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Second edge of placement 1: a fixed tile exactly 30 px to the right, at the same Top,
        ' touches the tile's right edge, so that tile's g edge is looked up. Exact equality is
        ' enough because of the snap above.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    ' The same odd-suffix name scan as the first loop, now matching against the
                    ' snapped position.
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle60_2.Left + 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                    ' g edges accept codes 3 and 4. A mismatch undoes the whole
                                    ' placement, including the snap and the Enabled = False set in
                                    ' the first scan.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d, the tile's own
                                        ' right edge.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' Third edge: a fixed tile exactly 53 px above, at the same Left, touches the tile's h
        ' side, so its b edge is read. Example: a tile snapped to Top 200, Left 130 matches a
        ' fixed tile at Top 147, Left 130. Codes 1 to 4 pass; anything else rejects the drop.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' Stored for pairing with chiffre1h in the third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        triangle60_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next

        End If

        ' Overlap check: any fixed tile with an even suffix (2, 4 or 6) at exactly the same Top
        ' and Left rejects the drop. triangle60_2 itself falls in this range and is disabled once
        ' snapped, so without the name test it would always collide with itself. This loop runs
        ' whether or not placement 1 succeeded.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                ' Re-enabling clears the fixed marker that was set when the tile
                                ' snapped.
                                triangle60_2.Enabled = True
                                triangle60_2.Top = triangle60_1.Top
                                triangle60_2.Left = triangle60_1.Left
                                triangle60_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Placement 1 accepted. The first row always pairs chiffre2d with chiffre1g. The second
        ' and third rows are filled only if those edges also touched a fixed tile.
        If trg1 = 1 Then

            ' A new calculseul instance is created for every accepted drop, and its labels are
            ' filled after it is shown.
            Dim calc As New calculseul

            calc.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. 1 adds in the given order. 2 (subtraction) and 4
            ' (division) put the larger value first; for example, chiffre2d = 3 and chiffre1g = 5
            ' show 5 - 3. 3 (multiplication) picks the order at random.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer each time it is called.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, then 2, which puts chiffre1g first.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's g edge (chiffre3g) with the tile's
            ' right edge (chiffre1d), using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then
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

            ' The third row pairs the upper neighbour's b edge (chiffre4b) with the tile's h edge
            ' (chiffre1h).
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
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

            ' A row with no touching neighbour shows "/" in both operands and its result box is
            ' disabled, so only rows with real pairs can be answered.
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

            ' With neither extra row, only one sum exists, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each active row's operand labels get nombrechiffre
            ' followed by " x"; unused rows are left untouched.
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
        ' Second placement, tried only when placement 1 found nothing: the tile to the left of a
        ' fixed tile. It mirrors placement 1 with the sides swapped, so the fixed tile's g edge
        ' faces the tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Same name-to-colour key as before, ending in g for the edge that
                                ' faces a tile placed on the left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The window is centred on (ctrl.Left − 30, ctrl.Top). Example: a
                                ' fixed tile at Left 100 gives a slot at 70, and a drop at Left 62
                                ' gives 62 − 70 = −8, which is inside the window.
                                If triangle60_2.Top - ctrl.Top <= 10 And triangle60_2.Top - ctrl.Top >= -10 And triangle60_2.Left - (ctrl.Left - 30) <= 10 And triangle60_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 and 4 accept a neighbour on the g side; any other
                                    ' code rejects the drop.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffrage leaves a g edge's value in chiffreg. It
                                        ' becomes the first operand pair with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle60_2.Top = ctrl.Top
                                        triangle60_2.Left = ctrl.Left - 30
                                        triangle60_2.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only on this path, and the handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Second edge: a fixed tile exactly 30 px to the left touches the tile's left edge.
            ' Its d edge (codes 2 or 4) is saved in chiffre3d for pairing with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' Third edge, as in placement 1: the fixed tile 53 px above, its b edge, codes 1 to 4,
            ' with the value in chiffre4b and the flag in trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle60_2.Top - 53 = ctrl3.Top And triangle60_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next

            End If


            ' The same even-suffix overlap rejection, now tested at placement 2's snapped
            ' position; the name test again excludes the tile itself.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Placement 2 accepted. The rows are chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h, under the same operation rules as placement
            ' 1.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction; for example, chiffre2g = 9 and chiffre1d
                    ' = 7 show 9 - 7.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Gives 1 or 2, which chooses the factor order as in placement 1.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second row exists only if the left-hand neighbour's d edge was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then

                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                ' The third row exists only if the upper neighbour's b edge was found.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then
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

                ' Rows without a partner are blanked and disabled, as in placement 1.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False


                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False



                End If

                ' The multiplier prefix is applied only to the rows actually in use.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"

                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third placement, tried only when both side placements failed: the tile sits 53 px below
        ' a fixed tile, so that tile's b edge faces the tile's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle60_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Window: both Top − ctrl.Top − 53 and Left − ctrl.Left must be
                                ' within ±10. Example: a fixed tile at Top 100, Left 40 and a drop
                                ' at Top 160, Left 35 give 7 and −5, so the tile snaps to Top 153,
                                ' Left 40.
                                If triangle60_2.Top - ctrl.Top - 53 <= 10 And triangle60_2.Top - ctrl.Top - 53 >= -10 And (triangle60_2.Left - ctrl.Left <= 10 And triangle60_2.Left - ctrl.Left >= -10) Then

                                    ' Every code from 1 to 4 accepts a b edge, so only a value
                                    ' outside that range rejects the drop here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffreb holds the b edge's value after chiffrage; it is
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle60_2.Top = ctrl.Top + 53
                                        triangle60_2.Left = ctrl.Left
                                        triangle60_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_2.Top = triangle60_1.Top
                                        triangle60_2.Left = triangle60_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for the below placement: a fixed tile exactly 30 px to the left
            ' contributes its d edge (codes 2 or 4) to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle60_2.Left - 30 = ctrl2.Left And triangle60_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' A fixed tile exactly 30 px to the right contributes its g edge (codes 3 or 4) to
            ' chiffre4g and sets trh3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle60_2.Left + 30 = ctrl3.Left And triangle60_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_2.Top = triangle60_1.Top
                                            triangle60_2.Left = triangle60_1.Left
                                            triangle60_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next

            End If
            ' The overlap rejection again, at the below-placement position.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_2.Top = ctrl4.Top And triangle60_2.Left = ctrl4.Left And ctrl4.Name <> "triangle60_2" Then
                                    triangle60_2.Enabled = True
                                    triangle60_2.Top = triangle60_1.Top
                                    triangle60_2.Left = triangle60_1.Left
                                    triangle60_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Placement 3 accepted. The rows are chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 4 and chiffre1h = 2 show 4 - 2; equal values take
                    ' the Else branch, which gives the same result.
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then

                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second row is filled only when the left neighbour's d edge touched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when the right neighbour's g edge touched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If

                End If
                ' Rows without a partner are blanked and disabled, as in the other placements.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False


                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False


                End If

                ' The multiplier prefix is applied to the active rows only.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"

                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"

                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement matched, which includes drops too close to socle1. The tile returns to
        ' triangle60_1's position; it was never disabled, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_2.Top = triangle60_1.Top
            triangle60_2.Left = triangle60_1.Left

        End If
        ' Every rejection path exits earlier, so a set flag here means the drop was fully
        ' accepted. compteurtriangle counts placed tiles and compteur displays that count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
