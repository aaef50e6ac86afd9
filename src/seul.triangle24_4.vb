' Handles the mouse release of one draggable tile on Panel1. A right-button release swaps it for
' triangle24_5; any other release tries to settle it against tiles already settled on the board.
' Three attachment attempts run in order, each only if the earlier ones did not snap: just right
' of a settled tile, just left of one, then just below one. Each snap is followed by
' exact-position checks for two more neighbours and a check that no even-numbered settled tile
' already sits on the spot. Colour codes and edge digits come from couleur_triangle and chiffrage,
' through shared fields set just before and read just after each call. A successful snap opens a
' calculseul form with one operand pair per matched contact and an operator chosen by operation,
' and it raises the placement counter; a mismatch sends the tile back to triangle24_1's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The handler works only through fields declared outside it. couleur1 is assigned just before
    ''' each call to couleur_triangle, and couleur is read just after. chiffre is assigned just
    ''' before each call to chiffrage, and chiffreg, chiffred or chiffreb is read just after.
    ''' Because of this, each Call must stay directly after the assignment it depends on, and each
    ''' result must be copied before the next call overwrites it.
    ''' </summary>
    Private Sub triangle24_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_4.MouseUpEvent
        ' Button 2 hides this tile and shows triangle24_5 in front. The swap ends the handler, so
        ' the placement checks below do not run for triangle24_4.
        If e.button = 2 Then
            triangle24_4.Visible = False
            triangle24_5.Visible = True
            triangle24_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Buttons other than 1 and 2 still fall
        ' through into the placement checks below, with _mouseDown left as it was.
        If (e.button = 1) Then _mouseDown = False
        ' The nine flags cover the three attachment attempts (suffix 1, 2, 3). For each attempt
        ' they record whether the first contact (trg), the second (trd) and the third (trh)
        ' matched. They are shared fields, so they are cleared on every release before anything
        ' below reads them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed digits belonging to this tile. Each row of the calculation form pairs
        ' one of them with the digit chiffrage returns for the neighbouring tile that touches it.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 6
        ' First attempt: build every name triangleN_M with N from 1 to 61 and odd M, which gives
        ' 183 names, and compare each one with every control in Panel1. Names with no control
        ' simply match nothing. Because triangle24_4 has an even suffix, it never meets itself in
        ' this sweep.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                'si le triangle existe, que il est à l'endroit
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as settled for these scans. The dragged tile
                        ' must also sit above socle1 by more than one tile height. For example,
                        ' with socle1.Top = 400 and a height of 53, its Top must be under 347.
                        If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the eight letters of "triangle", and the
                            ' length 12 simply takes the whole remainder. So "triangle12_3" gives
                            ' "coul12_3d".
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every settled tile before the distance
                            ' test. couleur is therefore refreshed even for tiles too far away to
                            ' matter, and only the value left by the in-range tile is used.
                            Call couleur_triangle()
                            ' The snap zone is within 10 pixels on both axes of the spot 30 pixels
                            ' right of the settled tile. Example: a settled tile at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give offsets of 7 and -5, both
                            ' in range, so the tile jumps to (130, 200).
                            If triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left + 30) <= 10 And triangle24_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 accept this contact.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    Call chiffrage()

                                    ' Copy the neighbour's digit now, because chiffred is
                                    ' overwritten the next time chiffrage runs.
                                    chiffre2d = chiffred
                                    triangle24_4.Top = ctrl.Top
                                    triangle24_4.Left = ctrl.Left + 30
                                    ' Disabling the tile makes it count as settled for every later
                                    ' scan. The neighbour checks that follow use exact equality,
                                    ' which only works because Top and Left were just copied from
                                    ' a settled tile.
                                    triangle24_4.Enabled = False
                                    ' The loops do not stop after a match, so later settled tiles
                                    ' are still tested against the new, snapped position.
                                    trg1 = 1
                                Else
                                    ' A wrong colour here returns the tile to triangle24_1's
                                    ' position and stops at once. No neighbour check, form or
                                    ' counter update happens.
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    Exit Sub
                                End If '4
                            End If '3
                        End If '2
                    End If '1
                Next
            Next
        Next
        ' Second contact of the first attempt: a settled odd-numbered tile exactly 30 pixels
        ' further right on the same row, read through its "g" colour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' An off-grid tile could never meet this exact test; the earlier
                                ' snap is what makes equality reachable.
                                If triangle24_4.Left + 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 accept. Any other code undoes the snap, and
                                    ' re-enabling the tile takes it back out of the settled set
                                    ' that every scan looks for.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Later paired with the tile's own chiffre1d in the second
                                        ' row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
                                        Exit Sub
                                    End If '4
                                End If '3
                            End If '2
                        End If '1
                    Next
                Next
            Next
        End If

        ' Third contact: a settled tile whose Top is exactly 53 less, at the same Left, read
        ' through its "b" colour. Codes 1 and 4 accept.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Later paired with the tile's own chiffre1h in the third
                                        ' row of the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        triangle24_4.Enabled = True
                                        Exit Sub
                                    End If '4
                                End If '3
                            End If '2
                        End If '1
                    Next
                Next
            Next
        End If
        'triangle droit
        For h = 1 To 61
            ' The even-suffixed tiles are checked only for sitting on exactly the same spot. This
            ' check runs whether or not the first attempt snapped, and it uses the tile's current
            ' position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                'si le triangle existe, que il est à l'endroit
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A settled even-numbered tile at exactly this Top and Left means the
                            ' spot is taken. The name test stops a snapped, and therefore
                            ' disabled, triangle24_4 from matching itself, since it belongs to
                            ' this even set.
                            If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then

                                ' The tile goes home draggable. Flags already set by this release
                                ' stay set, but Exit Sub skips everything after this point, so no
                                ' form opens and compteurtriangle is unchanged.
                                triangle24_4.Enabled = True
                                triangle24_4.Top = triangle24_1.Top
                                triangle24_4.Left = triangle24_1.Left
                                triangle24_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form opens for each successful release. Timer2 is started and
            ' valide.Text is set to "1" before any row is filled.
            Dim oui As New calculseul()
            oui.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the operator: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Any other value leaves the first row's operand and sign fields unset.
            If operation = 1 Then
                oui.chiffre1.Text = chiffre2d
                oui.chiffre2.Text = chiffre1g
                oui.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first. With chiffre1g = 9 and a
                    ' neighbour digit of 3, the row reads 9 - 3, not 3 - 9. Equal values take the
                    ' Else branch, which gives the same result either way.
                    If chiffre2d > chiffre1g Then
                        oui.chiffre1.Text = chiffre2d
                        oui.chiffre2.Text = chiffre1g
                    Else
                        oui.chiffre1.Text = chiffre1g
                        oui.chiffre2.Text = chiffre2d

                    End If
                    oui.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()

                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2. For example, Rnd = 0.7 gives 2.4, then 2, which puts the
                        ' tile's own digit first. Randomize reseeds from the system timer before
                        ' each draw.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oui.chiffre1.Text = chiffre2d
                            oui.chiffre2.Text = chiffre1g
                        Else
                            oui.chiffre1.Text = chiffre1g
                            oui.chiffre2.Text = chiffre2d
                        End If
                        oui.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division orders its operands like subtraction, larger first, so the
                            ' dividend is never the smaller digit.
                            If chiffre2d > chiffre1g Then
                                oui.chiffre1.Text = chiffre2d
                                oui.chiffre2.Text = chiffre1g
                            Else
                                oui.chiffre1.Text = chiffre1g
                                oui.chiffre2.Text = chiffre2d
                            End If
                            oui.signe1.Text = ":"
                        End If
                    End If
                End If

            End If
            ' Second row: the neighbour's chiffre3g against the tile's own chiffre1d, with the
            ' same operator ordering as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    oui.chiffre3.Text = chiffre3g
                    oui.chiffre4.Text = chiffre1d
                    oui.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            oui.chiffre3.Text = chiffre3g
                            oui.chiffre4.Text = chiffre1d
                        Else
                            oui.chiffre3.Text = chiffre1d
                            oui.chiffre4.Text = chiffre3g
                        End If
                        oui.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row makes its own random draw, so the rows of one form can be
                            ' ordered independently under multiplication.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                oui.chiffre3.Text = chiffre3g
                                oui.chiffre4.Text = chiffre1d
                            Else
                                oui.chiffre3.Text = chiffre1d
                                oui.chiffre4.Text = chiffre3g
                            End If
                            oui.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    oui.chiffre3.Text = chiffre3g
                                    oui.chiffre4.Text = chiffre1d
                                Else
                                    oui.chiffre3.Text = chiffre1d
                                    oui.chiffre4.Text = chiffre3g
                                End If
                                oui.signe2.Text = ":"
                            End If
                        End If
                    End If

                End If

            End If
            ' Third row: chiffre4b from the tile 53 pixels higher against the tile's own
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    oui.chiffre5.Text = chiffre4b
                    oui.chiffre6.Text = chiffre1h
                    oui.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            oui.chiffre5.Text = chiffre4b
                            oui.chiffre6.Text = chiffre1h
                        Else
                            oui.chiffre5.Text = chiffre1h
                            oui.chiffre6.Text = chiffre4b
                        End If
                        oui.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                oui.chiffre5.Text = chiffre4b
                                oui.chiffre6.Text = chiffre1h
                            Else
                                oui.chiffre5.Text = chiffre1h
                                oui.chiffre6.Text = chiffre4b
                            End If
                            oui.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    oui.chiffre5.Text = chiffre4b
                                    oui.chiffre6.Text = chiffre1h
                                Else
                                    oui.chiffre5.Text = chiffre1h
                                    oui.chiffre6.Text = chiffre4b
                                End If
                                oui.signe3.Text = ":"
                            End If
                        End If
                    End If

                End If

            End If
            ' A row with no matched contact shows "/" in both operands and in its result. Its
            ' result box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                oui.chiffre3.Text = "/"
                oui.chiffre4.Text = "/"
                oui.resultat2.Text = "/"
                oui.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                oui.chiffre5.Text = "/"
                oui.chiffre6.Text = "/"
                oui.resultat3.Text = "/"
                oui.resultat3.Enabled = False
            End If
            ' When only the first row exists, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                oui.total.Text = "/"
                oui.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a present row gets nombrechiffre
            ' followed by " x". The labels of rows without a contact are left untouched.
            If chiffremultiple = 1 Then
                oui.m1.Text = nombrechiffre & " x"
                oui.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    oui.m3.Text = nombrechiffre & " x"
                    oui.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    oui.m5.Text = nombrechiffre & " x"
                    oui.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap. The tile is offered 30 pixels
        ' left of a settled odd-numbered tile, read through that tile's "g" colour, and accepted
        ' on codes 2 or 4.
        If trg1 = 0 Then
            'triangle gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This uses the same 10-pixel zone, centred on ctrl.Left - 30.
                                ' Example: a settled tile at Left 100, Top 200 and a drop at Left
                                ' 65, Top 204 give 65 - 70 = -5 and 4, so the tile snaps to (70,
                                ' 200).
                                If triangle24_4.Top - ctrl.Top <= 10 And triangle24_4.Top - ctrl.Top >= -10 And triangle24_4.Left - (ctrl.Left - 30) <= 10 And triangle24_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre2g = chiffreg
                                        triangle24_4.Top = ctrl.Top
                                        triangle24_4.Left = ctrl.Left - 30
                                        triangle24_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never cleared
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        Exit Sub
                                    End If '4
                                End If '3
                            End If '2
                        End If '1
                    Next
                Next
            Next

            ' Next contact: a settled tile exactly 30 pixels further left, read through its "d"
            ' colour and accepted on codes 3 or 4. Its digit is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'si le triangle existe, que il est à l'endroit
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If '4
                                    End If '3
                                End If '2
                            End If '1
                        Next
                    Next
                Next
            End If
            ' Last contact of this attempt: a settled tile 53 pixels higher at the same Left, with
            ' the "b" colour and codes 1 or 4. Its digit goes to chiffre4b, as in the first
            ' attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'si le triangle existe, que il est à l'endroit
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle24_4.Top - 53 = ctrl3.Top And triangle24_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If '4
                                    End If '3
                                End If '2
                            End If '1
                        Next
                    Next
                Next
            End If

            'triangle droit
            For h = 1 To 61
                ' The occupied-spot check is repeated because the earlier one ran before this
                ' attempt moved the tile.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                ' The rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
                ' with chiffre1h. This mirrors the first attempt with the left and right sides
                ' exchanged.
                Dim oui As New calculseul()
                oui.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    oui.chiffre1.Text = chiffre2g
                    oui.chiffre2.Text = chiffre1d
                    oui.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Same ordering rule as before: the larger of the neighbour's digit and
                        ' the tile's chiffre1d goes first.
                        If chiffre2g > chiffre1d Then
                            oui.chiffre1.Text = chiffre2g
                            oui.chiffre2.Text = chiffre1d
                        Else
                            oui.chiffre1.Text = chiffre1d
                            oui.chiffre2.Text = chiffre2g

                        End If
                        oui.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                oui.chiffre1.Text = chiffre2g
                                oui.chiffre2.Text = chiffre1d
                            Else
                                oui.chiffre1.Text = chiffre1d
                                oui.chiffre2.Text = chiffre2g
                            End If
                            oui.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    oui.chiffre1.Text = chiffre2g
                                    oui.chiffre2.Text = chiffre1d
                                Else
                                    oui.chiffre1.Text = chiffre1d
                                    oui.chiffre2.Text = chiffre2g
                                End If
                                oui.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        oui.chiffre3.Text = chiffre3d
                        oui.chiffre4.Text = chiffre1g
                        oui.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                oui.chiffre3.Text = chiffre3d
                                oui.chiffre4.Text = chiffre1g
                            Else
                                oui.chiffre3.Text = chiffre1g
                                oui.chiffre4.Text = chiffre3d
                            End If
                            oui.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    oui.chiffre3.Text = chiffre3d
                                    oui.chiffre4.Text = chiffre1g
                                Else
                                    oui.chiffre3.Text = chiffre1g
                                    oui.chiffre4.Text = chiffre3d
                                End If
                                oui.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        oui.chiffre3.Text = chiffre3d
                                        oui.chiffre4.Text = chiffre1g
                                    Else
                                        oui.chiffre3.Text = chiffre1g
                                        oui.chiffre4.Text = chiffre3d
                                    End If
                                    oui.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        oui.chiffre5.Text = chiffre4b
                        oui.chiffre6.Text = chiffre1h
                        oui.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                oui.chiffre5.Text = chiffre4b
                                oui.chiffre6.Text = chiffre1h
                            Else
                                oui.chiffre5.Text = chiffre1h
                                oui.chiffre6.Text = chiffre4b
                            End If
                            oui.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    oui.chiffre5.Text = chiffre4b
                                    oui.chiffre6.Text = chiffre1h
                                Else
                                    oui.chiffre5.Text = chiffre1h
                                    oui.chiffre6.Text = chiffre4b
                                End If
                                oui.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        oui.chiffre5.Text = chiffre4b
                                        oui.chiffre6.Text = chiffre1h
                                    Else
                                        oui.chiffre5.Text = chiffre1h
                                        oui.chiffre6.Text = chiffre4b
                                    End If
                                    oui.signe3.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                ' The blanking rules are the same as in the first attempt, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    oui.chiffre3.Text = "/"
                    oui.chiffre4.Text = "/"
                    oui.resultat2.Text = "/"
                    oui.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    oui.chiffre5.Text = "/"
                    oui.chiffre6.Text = "/"
                    oui.resultat3.Text = "/"
                    oui.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    oui.total.Text = "/"
                    oui.total.Enabled = False
                End If
                ' The same " x" labelling applies, limited to the rows this attempt actually
                ' matched.
                If chiffremultiple = 1 Then
                    oui.m1.Text = nombrechiffre & " x"
                    oui.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        oui.m3.Text = nombrechiffre & " x"
                        oui.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        oui.m5.Text = nombrechiffre & " x"
                        oui.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third attempt, reached only when neither side attempt snapped. The tile is offered
        ' directly under a settled odd-numbered tile, read through that tile's "b" colour, and
        ' accepted on codes 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Subtracting 53 measures the offset from the spot under the
                                ' settled tile. Example: a settled tile at Top 200 and a drop at
                                ' Top 258 give 258 - 200 - 53 = 5, within 10, so Top becomes 253.
                                If triangle24_4.Top - ctrl.Top - 53 <= 10 And triangle24_4.Top - ctrl.Top - 53 >= -10 And triangle24_4.Left - ctrl.Left <= 10 And triangle24_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        Call chiffrage()

                                        chiffre2b = chiffreb
                                        ' Both coordinates are set exactly so that the side checks
                                        ' below can compare with equality.
                                        triangle24_4.Top = ctrl.Top + 53
                                        triangle24_4.Left = ctrl.Left
                                        triangle24_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_4.Top = triangle24_1.Top
                                        triangle24_4.Left = triangle24_1.Left
                                        Exit Sub
                                    End If '4
                                End If '3
                            End If '2
                        End If '1
                    Next
                Next
            Next
            ' Left contact under the attempt: a settled tile exactly 30 pixels to the left on the
            ' same row, with the "d" colour and codes 3 or 4. Its digit goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'si le triangle existe, que il est à l'endroit
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle24_4.Left - 30 = ctrl2.Left And triangle24_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If '4
                                    End If '3
                                End If '2
                            End If '1
                        Next
                    Next
                Next
            End If
            ' Right contact: a settled tile exactly 30 pixels to the right, with the "g" colour
            ' and codes 2 or 4. Its digit goes to chiffre4g, which only this attempt uses.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'si le triangle existe, que il est à l'endroit
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle24_4.Left + 30 = ctrl3.Left And triangle24_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle24_4.Top = triangle24_1.Top
                                            triangle24_4.Left = triangle24_1.Left
                                            triangle24_4.Enabled = True
                                            Exit Sub
                                        End If '4
                                    End If '3
                                End If '2
                            End If '1
                        Next
                    Next
                Next
            End If
            'triangle droit
            For h = 1 To 61
                ' Third run of the occupied-spot check, against whatever position this attempt may
                ' have set.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'si le triangle existe, que il est à l'endroit
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_4.Top = ctrl4.Top And triangle24_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle24_4" Then
                                    triangle24_4.Enabled = True
                                    triangle24_4.Top = triangle24_1.Top
                                    triangle24_4.Left = triangle24_1.Left
                                    triangle24_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
                ' with chiffre1d.
                Dim oui As New calculseul()
                oui.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    oui.chiffre1.Text = chiffre2b
                    oui.chiffre2.Text = chiffre1h
                    oui.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            oui.chiffre1.Text = chiffre2b
                            oui.chiffre2.Text = chiffre1h
                        Else
                            oui.chiffre1.Text = chiffre1h
                            oui.chiffre2.Text = chiffre2b

                        End If
                        oui.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()

                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                oui.chiffre1.Text = chiffre2b
                                oui.chiffre2.Text = chiffre1h
                            Else
                                oui.chiffre1.Text = chiffre1h
                                oui.chiffre2.Text = chiffre2b
                            End If
                            oui.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    oui.chiffre1.Text = chiffre2b
                                    oui.chiffre2.Text = chiffre1h
                                Else
                                    oui.chiffre1.Text = chiffre1h
                                    oui.chiffre2.Text = chiffre2b
                                End If
                                oui.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        oui.chiffre3.Text = chiffre3d
                        oui.chiffre4.Text = chiffre1g
                        oui.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                oui.chiffre3.Text = chiffre3d
                                oui.chiffre4.Text = chiffre1g
                            Else
                                oui.chiffre3.Text = chiffre1g
                                oui.chiffre4.Text = chiffre3d
                            End If
                            oui.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    oui.chiffre3.Text = chiffre3d
                                    oui.chiffre4.Text = chiffre1g
                                Else
                                    oui.chiffre3.Text = chiffre1g
                                    oui.chiffre4.Text = chiffre3d
                                End If
                                oui.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        oui.chiffre3.Text = chiffre3d
                                        oui.chiffre4.Text = chiffre1g
                                    Else
                                        oui.chiffre3.Text = chiffre1g
                                        oui.chiffre4.Text = chiffre3d
                                    End If
                                    oui.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                ' In this attempt the third row uses the right-hand neighbour's digit, not a tile
                ' above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        oui.chiffre5.Text = chiffre4g
                        oui.chiffre6.Text = chiffre1d
                        oui.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                oui.chiffre5.Text = chiffre4g
                                oui.chiffre6.Text = chiffre1d
                            Else
                                oui.chiffre5.Text = chiffre1d
                                oui.chiffre6.Text = chiffre4g
                            End If
                            oui.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    oui.chiffre5.Text = chiffre4g
                                    oui.chiffre6.Text = chiffre1d
                                Else
                                    oui.chiffre5.Text = chiffre1d
                                    oui.chiffre6.Text = chiffre4g
                                End If
                                oui.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        oui.chiffre5.Text = chiffre4g
                                        oui.chiffre6.Text = chiffre1d
                                    Else
                                        oui.chiffre5.Text = chiffre1d
                                        oui.chiffre6.Text = chiffre4g
                                    End If
                                    oui.signe3.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                ' Rows without a matched side contact are blanked and disabled as in the other
                ' attempts.
                If trd3 = 0 Then
                    oui.chiffre3.Text = "/"
                    oui.chiffre4.Text = "/"
                    oui.resultat2.Text = "/"
                    oui.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    oui.chiffre5.Text = "/"
                    oui.chiffre6.Text = "/"
                    oui.resultat3.Text = "/"
                    oui.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    oui.total.Text = "/"
                    oui.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    oui.m1.Text = nombrechiffre & " x"
                    oui.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        oui.m3.Text = nombrechiffre & " x"
                        oui.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        oui.m5.Text = nombrechiffre & " x"
                        oui.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Nothing snapped, so the tile returns to triangle24_1's position. No snap in this release
        ' disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_4.Top = triangle24_1.Top
            triangle24_4.Left = triangle24_1.Left

        End If
        ' Any successful snap counts once, even when both neighbour rows were blank. compteur
        ' shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
