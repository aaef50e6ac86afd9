' Handles the release of the draggable tile triangle40_4 on the board held in Panel1. A
' right-button release swaps it for triangle40_5. Any other release tries, in order, to attach the
' tile to the right of, to the left of, or below an already placed tile, where placed tiles are
' the disabled ones named triangle<n>_<odd>. Edge matches are decided by couleur_triangle from the
' key in couleur1, and neighbour numbers are read by chiffrage from the key in chiffre, both
' through class-level fields. Each touching edge becomes one row of a calculseul form, and any
' rejected drop sends the tile back to triangle40_1's position and leaves the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' At most one of the three attachments can succeed per release: the left attempt runs only
    ''' when trg1 is 0, and the below attempt only when trg1 and trg2 are both 0. Each attempt
    ''' follows the same sequence: snap, neighbour checks, occupancy check, then form. Any Exit Sub
    ''' skips everything after it, including the counter update at the end.
    ''' </summary>
    Private Sub triangle40_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_4.MouseUpEvent
        ' The right button hides this tile and shows triangle40_5 above the other controls. The
        ' snapping below does not run for triangle40_4.
        If e.button = 2 Then
            triangle40_4.Visible = False
            triangle40_5.Visible = True
            triangle40_5.BringToFront()
            ' Leaving here happens before the flags and edge numbers below are reset, so they keep
            ' whatever values the previous release left in them.
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Snapping is attempted on release of any button but
        ' the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Clearing all nine flags on each release keeps a row from a previous drop from appearing
        ' in this one. trg1, trg2 and trg3 record which attachment snapped the tile, and the
        ' matching trd and trh flags record whether a second and a third calculation row apply.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the numbers on the tile's own edges: 7 on the g edge, 8 on the d edge and 8 on
        ' the h edge. Each calculation row pairs one of them with the number read from the
        ' neighbour edge it touches.
        chiffre1g = 7 : chiffre1d = 8 : chiffre1h = 8

        ' First attempt: attach the tile on the right of a placed tile. The two loops produce 183
        ' names, from triangle1_1, triangle1_3 and triangle1_5 up to triangle61_5. Each name is
        ' looked up by a full scan of Panel1.Controls, so only odd-suffixed tiles can serve as
        ' anchors.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl As Control In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a tile already placed on the board. The
                        ' height test allows snapping only while the dragged tile's top is above
                        ' socle1.Top minus the height of triangle1_1, so a drop at or below that
                        ' line never snaps here.
                        If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid is 1-based, so starting at position 9 skips the eight letters of
                            ' "triangle". For triangle12_3 the key becomes coul12_3d, naming the d
                            ' edge of the anchor tile.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' The code reads couleur right after this call, so couleur_triangle
                            ' has to leave in couleur the code that matches the key in couleur1.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the point 30
                            ' pixels right of the anchor. Example: anchor at Top 100, Left 200 and
                            ' tile released at Top 106, Left 224. Then 106 - 100 = 6 and 224 - 230
                            ' = -6 are both inside the window, so the tile snaps to Top 100, Left
                            ' 230.
                            If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left + 30) <= 10 And triangle40_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts only codes 3 and 4. A tile lying within reach
                                ' whose edge has any other code rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is given the same key as the colour lookup and
                                    ' leaves the anchor's d-edge number in chiffred, which is
                                    ' copied here for the first calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters: the neighbour and occupancy checks
                                    ' below compare coordinates with strict equality, so an
                                    ' unsnapped tile could never match them.
                                    triangle40_4.Top = ctrl.Top
                                    triangle40_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, in the same way the
                                    ' anchor test above recognises other placed tiles.
                                    triangle40_4.Enabled = False
                                    ' The loop is not left after a match, so the scan goes on over
                                    ' the remaining names using the already snapped coordinates.
                                    trg1 = 1
                                Else
                                    ' On rejection the tile goes back to triangle40_1's position
                                    ' and the handler ends, so neither the left nor the below
                                    ' attempt is tried.
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next

        ' With the tile snapped, look for a placed tile directly on its right, 30 pixels further
        ' along at the same height, whose g edge touches the tile's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 As Control In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Strict equality works here because the tile now sits on exact
                                ' snapped coordinates. For a tile at Left 230, Top 100, the
                                ' neighbour must be at Left 260, Top 100.
                                If triangle40_4.Left + 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                    ' A g edge accepts codes 1 and 4. On a match, chiffre3g holds
                                    ' the neighbour's number and trd1 turns on the second
                                    ' calculation row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' here must also enable it again, besides moving it back
                                        ' to triangle40_1's position.
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Look for a placed tile above, whose b edge touches the tile's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 As Control In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The tile above has the same Left and a Top exactly 53 pixels
                                ' smaller. For a tile snapped at Top 153, Left 200, that is a tile
                                ' at Top 100, Left 200.
                                If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                    ' A b edge accepts codes 2 and 4. A match stores the
                                    ' neighbour's number in chiffre4b and turns on the third row
                                    ' through trh1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check scans the even-suffixed tiles, triangle1_2 to triangle61_6; a
        ' placed one sitting at exactly the tile's position makes the drop invalid. It runs even
        ' when trg1 is 0, and if it exits, the left and below attempts are never tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 As Control In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle40_4 has an even suffix itself and is disabled once snapped,
                            ' so without the name test it would match its own position.
                            If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                ' The tile is re-enabled so it can be dragged again from
                                ' triangle40_1's position.
                                triangle40_4.Enabled = True
                                triangle40_4.Top = triangle40_1.Top
                                triangle40_4.Left = triangle40_1.Left
                                triangle40_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul form is created and shown for each successful drop and then filled
            ' through its controls. Rows without a neighbour are blanked further down.
            Dim calculseul1 As calculseul = New calculseul
            calculseul1.Show()

            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign of each row: 1 shows "+", 2 shows "-", 3 shows "x" and 4
            ' shows ":". Any other value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                ' With "+" the order is fixed: the anchor's number first, then the tile's own g
                ' number.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With "-" the larger number goes first. With chiffre2d 9 and chiffre1g 7 the row
                ' reads 9 - 7, and with chiffre2d 3 it reads 7 - 3. On equal values the Else
                ' branch runs, which shows the same number twice.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, 0.7 gives 2.4, so mul is 2 and the tile's own number comes
                ' first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's g number with the tile's own d number, using the same ordering for each
            ' operation as the first row.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row is filled only when a tile above was found. It pairs the neighbour's b
            ' number with the tile's own h number.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing neighbour blanks its row with "/" and disables its result box.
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
            ' When only the first row is active, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by " x" in
            ' its pair of m labels, for example "3 x" when nombrechiffre is 3.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre.ToString + " x"
                calculseul1.m2.Text = nombrechiffre.ToString + " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre.ToString + " x"
                    calculseul1.m4.Text = nombrechiffre.ToString + " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre.ToString + " x"
                    calculseul1.m6.Text = nombrechiffre.ToString + " x"
                End If
            End If


        End If
        ' Second attempt, run only when the first did not snap: attach the tile on the left of a
        ' placed tile, so that the tile's d edge meets the anchor's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel window applies, now around the point 30 pixels
                                ' left of the anchor. An anchor at Left 200 and a tile released at
                                ' Left 178 give 178 - 170 = 8, so the tile snaps to Left 170.
                                If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left - 30) <= 10 And triangle40_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g-edge codes 1 and 4 are accepted, as in the
                                    ' right-neighbour test of the first attempt.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_4.Top = ctrl.Top
                                        triangle40_4.Left = ctrl.Left - 30
                                        triangle40_4.Enabled = False
                                        ' gauche is set to 1 only by this left attachment and is
                                        ' not cleared anywhere in this handler.
                                        trg2 = 1 : gauche = 1
                                    Else
                                        ' Rejection ends the handler before the below attempt is
                                        ' tried.
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Look for a placed tile 30 pixels further left at the same height, whose d edge meets
            ' the tile's g edge. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' For a tile snapped at Left 170, the neighbour must sit at
                                    ' Left 140 with the same Top.
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The tile above is tested as in the first attempt, with the same 53-pixel offset and
            ' b-edge codes, and its number goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-suffixed occupancy check as after the first attempt. It too
            ' runs whether or not the second attempt snapped, and an exit here skips the below
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form the first row pairs the anchor's g number with the tile's own d number.
            If trg2 = 1 Then

                Dim calculseul2 As calculseul = New calculseul
                calculseul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row pairs the left neighbour's d number with the tile's own g number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is built exactly as in the first attempt, from chiffre4b and the
                ' tile's h number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows and the total are blanked by the same rules as in the first form.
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
                    calculseul2.m1.Text = nombrechiffre.ToString + " x"
                    calculseul2.m2.Text = nombrechiffre.ToString + " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre.ToString + " x"
                        calculseul2.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre.ToString + " x"
                        calculseul2.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If


            End If
        End If
        ' Third attempt, run only when neither side attachment snapped: attach the tile below a
        ' placed tile, so that the tile's h edge meets the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the anchor at the same
                                ' Left. Example: anchor at Top 100, Left 200 and tile released at
                                ' Top 150, Left 205. Then 150 - 100 - 53 = -3 and 205 - 200 = 5,
                                ' so the tile snaps to Top 153, Left 200.
                                If triangle40_4.Top - ctrl.Top - 53 <= 10 And triangle40_4.Top - ctrl.Top - 53 >= -10 And triangle40_4.Left - ctrl.Left <= 10 And triangle40_4.Left - ctrl.Left >= -10 Then
                                    ' The b-edge codes 2 and 4 are accepted, and the anchor's
                                    ' number is kept in chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_4.Top = ctrl.Top + 53
                                        triangle40_4.Left = ctrl.Left
                                        triangle40_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The top side is taken by the anchor, so the other two rows come from side
            ' neighbours. The first is a placed tile 30 pixels to the left whose d edge meets the
            ' tile's g edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes a placed tile 30 pixels to the right whose g edge meets the tile's d
            ' edge. Its number goes to chiffre4g, and trh3 turns on the third row, which here
            ' holds a side neighbour rather than one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' For a tile snapped at Left 200, this right neighbour must
                                    ' sit at Left 230, and the left one tested above at Left 170.
                                    If triangle40_4.Left + 30 = ctrl3.Left And triangle40_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This is the last occupancy check, since no other attempt follows it.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form the first row pairs the anchor's b number with the tile's own h number.
            If trg3 = 1 Then
                Dim calculseul3 As calculseul = New calculseul
                calculseul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                ' operation is read again here, so signs and ordering follow the same rules as in
                ' the other two forms.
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row pairs the left neighbour's d number with the tile's own g number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row pairs the right neighbour's g number with the tile's own d number.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows and the total are blanked as in the other two forms.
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
                    calculseul3.m1.Text = nombrechiffre.ToString + " x"
                    calculseul3.m2.Text = nombrechiffre.ToString + " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre.ToString + " x"
                        calculseul3.m4.Text = nombrechiffre.ToString + " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre.ToString + " x"
                        calculseul3.m6.Text = nombrechiffre.ToString + " x"
                    End If
                End If


            End If
        End If
        ' No attachment snapped, so the tile goes back to triangle40_1's position. It was not
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_4.Top = triangle40_1.Top
            triangle40_4.Left = triangle40_1.Left
        End If
        ' A set flag here means the drop passed every check, because each rejection exits earlier.
        ' The counter shown in compteur then goes up by one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle.ToString
        End If

    End Sub
End Class
