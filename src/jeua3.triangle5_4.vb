' Handles the release of the dragged triangle tile triangle5_4 inside panel1. It tries to snap the
' tile to an already placed odd-numbered tile: first to that tile's right, then to its left, then
' below it. A contact is accepted only when couleur_triangle reports a matching colour for the
' touching side. Each check writes a key such as "coul5_3d" into couleur1 or chiffre and reads
' back couleur, chiffred, chiffreg or chiffreb, so these form-level fields carry data between the
' calls. After a snap, neighbours on the other sides are found, an even-numbered tile on the same
' spot rejects the drop, and a new calculseul window shows up to three digit pairs.
Imports System.Media
Imports System.Resources
Imports System.Drawing.Text
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle5_4. The code treats e.button 2 as the
    ''' right button and 1 as the left one. Any other value skips both of the first two tests and
    ''' goes straight to the placement checks.
    ''' </summary>
    Private Sub triangle5_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_4.MouseUpEvent
        If e.button = 2 Then
            ' A right click swaps the visible tile for triangle5_5. The checks below do not run for
            ' triangle5_4.
            Me.triangle5_4.Visible = False
            Me.triangle5_5.Visible = True
            ' BringToFront puts triangle5_5 on top of any overlapping controls in the z-order.
            Me.triangle5_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The placement checks below run for every button
        ' except 2.
        If e.button = 1 Then _mouseDown = False


        ' The nine flags record which contacts this call found. The trg1/trd1/trh1 group is for a
        ' drop to the right of a tile, trg2/trd2/trh2 for a drop to its left, and trg3/trd3/trh3
        ' for a drop below it. They must be zeroed first because later branches test trg1 = 0 and
        ' trg2 = 0 to decide whether to try the next placement.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' These are the digits carried by this tile itself. chiffre1g pairs with a neighbour's d
        ' digit, chiffre1d with a neighbour's g digit, and chiffre1h with a b digit. For example,
        ' a drop to the right of a tile whose d digit is 3 gives the pair 3 and 6 in calculseul's
        ' first row.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1h = 7


        ' Candidate anchors are the odd-numbered names triangle1_1 through triangle61_5, since b
        ' takes 1, 3 and 5. For each of the 183 names every control in panel1 is compared by name,
        ' so a name with no control is simply never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mid from position 9 drops the eight letters of "triangle". So "triangle5_3"
                ' yields "5_3", and couleur1 becomes "coul5_3d".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed anchors. A snap is tried only while
                        ' the dragged tile's top is above Socle1.Top minus one tile height; a drop
                        ' at or below that line is not snapped here.
                        If ctrl.Enabled = False And Me.triangle5_4.Top < Socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read just after this call, so couleur1 has to hold the
                            ' key for the facing side before couleur_triangle runs.
                            couleur_triangle()

                            ' The drop is accepted when the tile lies within 10 pixels, vertically
                            ' and horizontally, of the slot 30 pixels right of the anchor.
                            ' Example: an anchor at Left 100, Top 200 and a release at Left 137,
                            ' Top 195 give 137 − 130 = 7 and 195 − 200 = −5. Both are in range, so
                            ' the tile snaps to Left 130, Top 200.
                            If Me.triangle5_4.Top - ctrl.Top <= 10 And Me.triangle5_4.Top - ctrl.Top >= -10 And Me.triangle5_4.Left - (ctrl.Left + 30) <= 10 And Me.triangle5_4.Left - (ctrl.Left + 30) >= -10 Then
                                'vérif couleur
                                If couleur = 3 Or couleur = 4 Then
                                    'on prend le chiffre en haut et droit de la chute sur le socle :)
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the key in chiffre and its result is read
                                    ' back through chiffred here. Elsewhere it is read through
                                    ' chiffreg or chiffreb, matching the side letter at the end of
                                    ' the key.
                                    chiffrage()
                                    ' chiffre2d holds the anchor's d digit for the first row of
                                    ' the calculation.
                                    chiffre2d = chiffred
                                    ' Snapping puts the tile exactly on the grid, which the
                                    ' exact-equality neighbour checks below depend on. Disabling
                                    ' it marks it as placed for the disabled-control tests of
                                    ' later drops. If several anchors fall within range, the last
                                    ' one visited sets the final position. On a colour mismatch
                                    ' the tile goes back to triangle5_1's position and the handler
                                    ' ends without counting the move.
                                    Me.triangle5_4.Top = ctrl.Top : Me.triangle5_4.Left = ctrl.Left + 30 : Me.triangle5_4.Enabled = False : trg1 = 1
                                Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the tile snapped right of an anchor, a second scan looks for another placed tile
        ' exactly 30 pixels further right on the same row. That tile's g side faces this tile's d
        ' side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in "g" because the neighbour's left side is the one
                                ' touching this tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the tile was just moved
                                ' onto the anchor's grid position.
                                If (Me.triangle5_4.Left + 30 = ctrl2.Left And Me.triangle5_4.Top = ctrl2.Top) Then
                                    'vérif couleur

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' A matching neighbour supplies the second pair, its g
                                        ' digit with chiffre1d. A mismatch undoes the whole drop
                                        ' and re-enables the tile, even though the first contact
                                        ' was valid.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' This is the third contact for this placement: a placed tile exactly 53 pixels above,
        ' whose b digit pairs with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Top - 53 = ctrl3.Top means ctrl3 sits directly above at the same
                                ' Left. Only that exact offset matches.
                                If (Me.triangle5_4.Top - 53 = ctrl3.Top And Me.triangle5_4.Left = ctrl3.Left) Then
                                    'vérif couleur
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared with the left-side placement, which
                                        ' stores its upper neighbour's digit in the same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Before any calculation is shown, the even-numbered tiles (i is 2, 4 or 6) are checked.
        ' If a placed one already occupies exactly the snapped position, the drop is refused.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle5_4 itself, which is even-numbered
                            ' and now disabled at that very spot.
                            If Me.triangle5_4.Top = ctrl4.Top And Me.triangle5_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_4" Then
                                Me.triangle5_4.Enabled = True
                                ' A refusal re-enables the tile and sends it back to triangle5_1's
                                ' position. trg1 may already be 1, but Exit Sub skips both the
                                ' window and the counter.
                                Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for every accepted drop. Its labels are
        ' filled after Show, so they change on a form that is already visible.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' Judging by the sign each branch writes, operation selects addition (1), subtraction
            ' (2), multiplication (3) or division (4). Any other value leaves the first row's
            ' digits and sign as the form created them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value, by the > comparison, is written first.
                ' Example: chiffre2d = 3 and chiffre1g = 6 make 3 > 6 false, so the row reads 6 -
                ' 3. Equal values take the Else branch and show the same figures.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its digits the same way as subtraction, larger value first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour was found. It follows
            ' the same operation rules, pairing chiffre3g with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"

                End If
            End If

            ' The third row uses the tile above, pairing its b digit chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"

                End If
            End If

            ' A row without a neighbour shows "/" in its digits and result box. The box is also
            ' disabled, so nothing can be typed there.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' When only the first row is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x"; a nombrechiffre of 2 shows "2 x". Rows marked "/" keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' The second placement runs only when no right-hand snap happened. The tile is matched
        ' against the slot 30 pixels left of an anchor, and the anchor's g side is the one
        ' checked.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle5_4.Top < Socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same ±10 pixels, now around ctrl.Left - 30.
                                ' Example: an anchor at Left 100 and a tile at Left 64 give 64 −
                                ' 70 = −6, which passes.
                                If Me.triangle5_4.Top - ctrl.Top <= 10 And Me.triangle5_4.Top - ctrl.Top >= -10 And Me.triangle5_4.Left - (ctrl.Left - 30) <= 10 And Me.triangle5_4.Left - (ctrl.Left - 30) >= -10 Then
                                    'vérif couleur
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' gauche is set to 1 only in this placement and is not
                                        ' reset at the top of the handler, so it keeps that value
                                        ' in later calls.
                                        Me.triangle5_4.Top = ctrl.Top : Me.triangle5_4.Left = ctrl.Left - 30 : Me.triangle5_4.Enabled = False : trg2 = 1 : gauche = 1
                                    Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This scan looks for a placed tile exactly 30 pixels to the left of the snapped tile.
            ' Its d side faces this tile's g side and gives chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (Me.triangle5_4.Left - 30 = ctrl2.Left And Me.triangle5_4.Top = ctrl2.Top) Then
                                        'vérif couleur

                                        If couleur = 3 Or couleur = 4 Then
                                            'on prend le chiffre en haut et droit de la chute sur le socle :)

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in the second row
                                            ' below.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' As in the first placement, a tile 53 pixels above supplies a b digit. It goes into
            ' chiffre4b and pairs with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (Me.triangle5_4.Top - 53 = ctrl3.Top And Me.triangle5_4.Left = ctrl3.Left) Then
                                        'vérif couleur
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The same overlap test against placed even-numbered tiles runs here, after the
            ' neighbour scans and before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle5_4.Top = ctrl4.Top And Me.triangle5_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_4" Then
                                    Me.triangle5_4.Enabled = True
                                    Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For a left-side drop, the first row pairs the anchor's g digit chiffre2g with
            ' chiffre1d, the second row chiffre3d with chiffre1g, and the third row chiffre4b with
            ' chiffre1h. The operation, "/" and m label rules match the right-side drop.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    'générer le nombre aller: 1 : gauche droite bas
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"

                End If
                ' The second row appears only if a tile was found on the far left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"

                    End If
                End If

                ' The third row appears only if a tile was found 53 pixels above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If
                ' trd2 and trh2 stay 0 when their scans found nothing, and that selects the "/"
                ' placeholders.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The m labels follow the same rule as before, limited to the rows that were
                ' filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third placement runs only when neither horizontal snap happened. The tile is matched
        ' against the slot 53 pixels directly below an anchor, and the anchor's b side is the one
        ' checked.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle5_4.Top < Socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 measures the distance from the slot under the
                                ' anchor. Example: an anchor at Top 200 and a tile at Top 258 give
                                ' 258 − 200 − 53 = 5, which is within ±10.
                                If Me.triangle5_4.Top - ctrl.Top - 53 <= 10 And Me.triangle5_4.Top - ctrl.Top - 53 >= -10 And Me.triangle5_4.Left - ctrl.Left <= 10 And Me.triangle5_4.Left - ctrl.Left >= -10 Then
                                    'vérif couleur
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping puts the tile at Top ctrl.Top + 53 and the
                                        ' anchor's Left; the anchor's b digit goes into chiffre2b
                                        ' to pair with chiffre1h.
                                        Me.triangle5_4.Top = ctrl.Top + 53 : Me.triangle5_4.Left = ctrl.Left : Me.triangle5_4.Enabled = False : trg3 = 1
                                    Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Below an anchor, the side neighbours are looked up next. The first is a tile exactly
            ' 30 pixels to the left, whose d digit pairs with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour's right side faces this tile, so the key
                                    ' ends in "d".
                                    If (Me.triangle5_4.Left - 30 = ctrl2.Left And Me.triangle5_4.Top = ctrl2.Top) Then
                                        'vérif couleur

                                        If couleur = 3 Or couleur = 4 Then
                                            'on prend le chiffre en haut et droit de la chute sur le socle :)

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The other side neighbour is a tile exactly 30 pixels to the right, whose g digit
            ' becomes chiffre4g and pairs with chiffre1d. In this placement trh3 marks that
            ' right-hand neighbour, not a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Left + 30 = ctrl3.Left selects the slot immediately right of
                                    ' the snapped tile on the same row.
                                    If (Me.triangle5_4.Left + 30 = ctrl3.Left And Me.triangle5_4.Top = ctrl3.Top) Then
                                        'vérif couleur

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is used only by this placement's third
                                            ' row.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else : Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The same overlap test runs again before the window for a drop under a tile.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle5_4.Top = ctrl4.Top And Me.triangle5_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle5_4" Then
                                    Me.triangle5_4.Enabled = True
                                    Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left : Me.triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' For a drop under a tile, the first row pairs chiffre2b with chiffre1h, the second
            ' row chiffre3d with chiffre1g, and the third row chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    'générer le nombre aller: 1 : gauche droite bas
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"

                End If
                ' The second row requires the left-hand neighbour found in this placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"

                    End If
                End If
                ' The third row requires the right-hand neighbour, which here is flagged by trh3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        'générer le nombre aller: 1 : on prend deux chiffres soit le droit , soit le gauche
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If
                ' The same placeholder and disabled-box rules apply, using the third placement's
                ' flags.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The m labels are prefixed only for the rows that were filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no placement matched, the tile returns to triangle5_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle5_4.Top = Me.triangle5_1.Top : Me.triangle5_4.Left = Me.triangle5_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle, and the compteur label shows the new
        ' count. Rejected drops left through Exit Sub earlier and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
