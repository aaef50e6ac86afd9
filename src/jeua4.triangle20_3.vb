' Handles the release of the mouse on the triangle20_3 tile. It snaps the tile next to a tile
' already placed on Panel1 when the touching edges carry accepted colours, then opens a calculseul
' form with rows built from the numbers on those edges. Three placements are tried in order, and
' each is tried only if the earlier ones did not snap: to the right of a placed tile, to its left,
' then above it. Each first snap is followed by exact checks for further neighbours at 30 pixels
' across and 53 pixels down. Lookups go through shared fields: couleur1 is set before
' couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and chiffred,
' chiffreg or chiffreh is read after it. A colour mismatch or an exact overlap sends the tile back
' to triangle20_2's position and leaves the handler, while a successful placement raises
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle20_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_3.MouseUpEvent
        ' The right button swaps this tile for triangle20_4 at the front. The rest of the handler
        ' does not run for triangle20_3.
        If e.button = 2 Then
            triangle20_3.Visible = False
            triangle20_4.Visible = True
            triangle20_4.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. Any button other than the right one still goes
        ' through all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for each of the three placements, whether the first snap (trg), a
        ' side neighbour (trd) and a lower neighbour (trh) were found. They are cleared on every
        ' release so that a result from an earlier drop cannot carry into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this tile's own edges and serve as the partner operand in each
        ' calculseul row. chiffre1g is paired with a tile on this tile's left, chiffre1d with one
        ' on its right and chiffre1b with one below.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 7
        ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6.
        ' Every control in Panel1 is visited for each name, so one scan walks the control
        ' collection 183 times.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name is rebuilt for each pair and compared with each control's Name, so a
                ' name with no matching control simply contributes nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The height test only accepts
                        ' tiles whose Top is strictly above socle1.Top minus one triangle1_1
                        ' height.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and
                            ' because 12 is more than what remains, it keeps the whole rest. For
                            ' example, "triangle20_4" gives "coul20_4d", the key for that tile's d
                            ' edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 has to be
                            ' assigned first.
                            couleur_triangle()
                            ' Snap test for placing this tile 30 pixels to the right of ctrl, with
                            ' 10 pixels of play on each axis. With ctrl at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195, the differences are 5 and -5, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And
                               triangle20_3.Left - (ctrl.Left + 30) <= 10 And triangle20_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 4 is accepted by every edge test in this handler.
                                ' Otherwise a d edge needs 1, a g edge 2 and an h edge 3.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre is set to the same key as couleur1, so the chiffred
                                    ' read after chiffrage belongs to ctrl's d edge. It becomes
                                    ' the first operand of row one.
                                    chiffre2d = chiffred
                                    triangle20_3.Top = ctrl.Top
                                    triangle20_3.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, which is the same test
                                    ' the scans apply to other tiles. The refusal paths further
                                    ' down therefore set Enabled back to True.
                                    triangle20_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A close drop against a refused colour sends the tile back to
                                    ' triangle20_2's position. Exit Sub skips the counter and
                                    ' every later placement attempt.
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' The side and lower checks run only once the tile has snapped, because they measure exact
        ' offsets from its new position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' This uses the same name range as the first scan, but with no height limit,
                    ' and the position must match exactly instead of within 10 pixels.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only disabled, already placed tiles are considered as neighbours.
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' ctrl2 must sit exactly 30 pixels to the right at the same Top.
                                ' Its g edge is the one that faces this tile.
                                If triangle20_3.Left + 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then

                                    ' A match stores chiffreg as chiffre3g for row two.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A refused second neighbour undoes the whole snap.
                                        ' Enabled is reset because the first scan disabled the
                                        ' tile.
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' If the side check refused the drop, Exit Sub has already left, so this check only ever
        ' sees a tile that is still snapped.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' ctrl3 must be exactly 53 pixels lower at the same Left, and its
                                ' h edge is read.
                                If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then

                                    ' A match stores chiffreh as chiffre4h for row three.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A refused lower neighbour undoes the snap in the same
                                        ' way as a refused side neighbour.
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check over placed tiles with odd suffixes 1, 3 and 5. It runs whether or not the
        ' first placement snapped, so a drop landing exactly on such a tile is refused even
        ' without a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        ' The name test is needed because triangle20_3 is itself an odd-suffixed
                        ' tile and, once snapped, is disabled at its own position, so it would
                        ' otherwise always match itself.
                        If Not ctrl4.Enabled And triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                            triangle20_3.Enabled = True
                            triangle20_3.Top = triangle20_2.Top
                            triangle20_3.Left = triangle20_2.Left
                            triangle20_3.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next
        ' Reaching this point with trg1 set means the side and lower checks either matched or
        ' found nothing, since any refusal would have exited.
        If trg1 = 1 Then

            ' A new calculseul form is created and shown on each successful placement. Its text is
            ' filled after Show: row one from the first snap, row two from the side neighbour and
            ' row three from the lower neighbour.
            Dim cal As New calculseul
            cal.Show()
            ' operation chooses the sign and the operand order. 1 keeps the neighbour's number
            ' first, 2 and 4 put the operand that compares greater first, and 3 picks the order at
            ' random.
            If operation = 1 Then
                cal.chiffre1.Text = chiffre2d
                cal.chiffre2.Text = chiffre1g
                cal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d of 3 against chiffre1g of 7 fails the test, so row one
                ' shows 7 - 3.
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is always 1 or 2.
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
                If chiffre2d > chiffre1g Then
                    cal.chiffre1.Text = chiffre2d
                    cal.chiffre2.Text = chiffre1g
                Else
                    cal.chiffre1.Text = chiffre1g
                    cal.chiffre2.Text = chiffre2d
                End If
                cal.signe1.Text = ":"
            End If
            ' Row two is filled only when a right-hand neighbour matched. It pairs chiffre3g with
            ' this tile's chiffre1d, using the same per-operation rules as row one.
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
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b, again using the same
            ' per-operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    cal.chiffre5.Text = chiffre4h
                    cal.chiffre6.Text = chiffre1b
                    cal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h

                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                    Else
                        cal.chiffre5.Text = chiffre1b
                        cal.chiffre6.Text = chiffre4h
                    End If
                    cal.signe3.Text = ":"
                End If
            End If
            ' A row whose neighbour was not found has both operands and its answer box set to "/",
            ' and the answer box is disabled so nothing can be entered there.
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
            ' When only row one has operands, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                cal.total.Text = "/"
                cal.total.Enabled = False
            End If
            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into the m
            ' labels of row one and of each other row that has operands. Blanked rows keep their
            ' labels as they were.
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
        End If
        ' Second placement, tried only when the first did not snap. This tile goes 30 pixels to
        ' the left of a placed tile, and that tile's g edge is tested.
        If trg1 = 0 Then


            ' This scan uses the same 183 names and height limit as the first placement, but is
            ' keyed on g edges.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, now centred on ctrl.Left - 30.
                                ' With ctrl at Left 100 and a drop at Left 78, the difference is
                                ' 8, so the tile snaps to Left 70.
                                If triangle20_3.Top - ctrl.Top <= 10 And triangle20_3.Top - ctrl.Top >= -10 And
                                    triangle20_3.Left - (ctrl.Left - 30) <= 10 And triangle20_3.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A match stores chiffreg as chiffre2g, snaps and disables the
                                    ' tile, and sets trg2.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_3.Top = ctrl.Top
                                        triangle20_3.Left = ctrl.Left - 30
                                        triangle20_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and nowhere else in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' As in the first placement, the neighbour checks depend on the tile having snapped.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' With the tile now on the left of ctrl, the side neighbour is
                                ' looked for a further 30 pixels left, and its d edge is read into
                                ' chiffre3d.
                                If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The lower neighbour is checked only after the side check let the snap stand.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour uses the same 53-pixel offset and h edge as
                                ' in the first placement, and fills chiffre4h.
                                If triangle20_3.Top + 53 = ctrl3.Top And triangle20_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh2 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first placement, refusing an exact landing on any
            ' other placed odd-suffixed tile.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                            End If
                    Next
                Next
            Next
            ' The rows mirror the first placement with the sides swapped: chiffre2g against
            ' chiffre1d, chiffre3d against chiffre1g, and chiffre4h against chiffre1b.
            If trg2 = 1 Then

                Dim cal As New calculseul
                cal.Show()
                ' Addition keeps the neighbour's chiffre2g first, while subtraction and division
                ' put the operand that compares greater first.
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2g
                    cal.chiffre2.Text = chiffre1d
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cal.chiffre1.Text = chiffre2g
                        cal.chiffre2.Text = chiffre1d
                    Else
                        cal.chiffre1.Text = chiffre1d
                        cal.chiffre2.Text = chiffre2g
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row two is filled only if a left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only if a lower neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows this placement's own flags, trd2 and trh2.
                If trd2 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If



        ' Third placement, tried only when neither side snap succeeded. This tile goes directly
        ' above a placed tile, and that tile's h edge is tested.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the drop against ctrl.Top - 53. With ctrl at
                                ' Top 300 and a drop at Top 240, the result is 240 - 300 + 53 =
                                ' -7, which is inside the window, so the tile snaps to Top 247 at
                                ' ctrl's Left.
                                If triangle20_3.Top - ctrl.Top + 53 <= 10 And triangle20_3.Top - ctrl.Top + 53 >= -10 And
                                triangle20_3.Left - ctrl.Left <= 10 And triangle20_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snapped tile sits one 53-pixel row above ctrl,
                                        ' matching the offset the lower-neighbour checks use.
                                        triangle20_3.Top = ctrl.Top - 53
                                        triangle20_3.Left = ctrl.Left
                                        triangle20_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' Both side neighbours are checked next: the left one through its d edge and the right
            ' one through its g edge. Either match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' The left neighbour must sit exactly 30 pixels left at the same
                                ' Top.
                                If triangle20_3.Left - 30 = ctrl2.Left And triangle20_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' The right neighbour must sit exactly 30 pixels right. A match stores chiffre3g and
            ' sets the same trd3 flag that the left check uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If triangle20_3.Left + 30 = ctrl3.Left And triangle20_3.Top = ctrl3.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1
                                    Else
                                        triangle20_3.Top = triangle20_2.Top
                                        triangle20_3.Left = triangle20_2.Left
                                        triangle20_3.Enabled = True
                                        Exit Sub
                                    End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Same overlap check as in the other two placements.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle20_3.Top = ctrl4.Top And triangle20_3.Left = ctrl4.Left And ctrl4.Name <> "triangle20_3" Then
                                    triangle20_3.Enabled = True
                                    triangle20_3.Top = triangle20_2.Top
                                    triangle20_3.Left = triangle20_2.Left
                                    triangle20_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                            End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h, the h edge of the tile below, with chiffre1b.
            If trg3 = 1 Then

                Dim cal As New calculseul
                cal.Show()
                If operation = 1 Then
                    cal.chiffre1.Text = chiffre2h
                    cal.chiffre2.Text = chiffre1b
                    cal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        cal.chiffre1.Text = chiffre2h
                        cal.chiffre2.Text = chiffre1b
                    Else
                        cal.chiffre1.Text = chiffre1b
                        cal.chiffre2.Text = chiffre2h
                    End If
                    cal.signe1.Text = ":"
                End If
                ' Row two always reads chiffre3d against chiffre1g, whichever side neighbour set
                ' trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre3.Text = chiffre3d
                        cal.chiffre4.Text = chiffre1g
                        cal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cal.chiffre3.Text = chiffre3d
                            cal.chiffre4.Text = chiffre1g
                        Else
                            cal.chiffre3.Text = chiffre1g
                            cal.chiffre4.Text = chiffre3d
                        End If
                        cal.signe2.Text = ":"
                    End If
                End If
                ' No lower neighbour is looked for in this placement, so trh3 stays 0 and the
                ' block below fills row three with "/".
                If trh3 = 1 Then
                    If operation = 1 Then
                        cal.chiffre5.Text = chiffre4h
                        cal.chiffre6.Text = chiffre1b
                        cal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            cal.chiffre5.Text = chiffre4h
                            cal.chiffre6.Text = chiffre1b
                        Else
                            cal.chiffre5.Text = chiffre1b
                            cal.chiffre6.Text = chiffre4h
                        End If
                        cal.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows trd3 and trh3.
                If trd3 = 0 Then
                    cal.chiffre3.Text = "/"
                    cal.chiffre4.Text = "/"
                    cal.resultat2.Text = "/"
                    cal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    cal.chiffre5.Text = "/"
                    cal.chiffre6.Text = "/"
                    cal.resultat3.Text = "/"
                    cal.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    cal.total.Text = "/"
                    cal.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    cal.m1.Text = nombrechiffre & " x"
                    cal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cal.m3.Text = nombrechiffre & " x"
                        cal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        cal.m5.Text = nombrechiffre & " x"
                        cal.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The counter rises once per successful drop, whichever placement succeeded, and the
        ' refusal paths that exit above never reach it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched nothing in any placement returns the tile to triangle20_2's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_3.Top = triangle20_2.Top
            triangle20_3.Left = triangle20_2.Left
        End If
    End Sub

End Class
