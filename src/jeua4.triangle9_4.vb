' Handles the mouse release on the draggable piece triangle9_4: a right release swaps it for
' triangle9_5, and otherwise the piece is tried against the disabled pieces in Panel1 in three
' arrangements, each tried only when the earlier ones anchored nothing. An arrangement snaps the
' piece beside a disabled piece whose couleur value fits, then checks neighbours at exact offsets
' the same way; a match with an unfitting couleur value sends the piece back to the position of
' triangle9_1 and leaves the handler. After a snap, a calculseul window is filled with pairs built
' from the neighbours' chiffre values and this piece's fixed values 9, 4 and 5, shaped by the
' operation, chiffremultiple and nombrechiffre values. The trg, trd and trh flags carry each
' search's outcome to the display and counter steps, so the searches must run first.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle9_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_4.MouseUpEvent
        ' One calculseul window per arrangement; at most one is created per release, because trg2
        ' can only be set while trg1 is 0 and trg3 only while both are 0.
        Dim f1 As calculseul
        Dim f2 As calculseul
        Dim f3 As calculseul
        ' Button 2 swaps the shown triangle for triangle9_5. The placement logic below does not run
        ' after a right release.
        If (e.button = 2) Then
            triangle9_4.Visible = False
            triangle9_5.Visible = True
            triangle9_5.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown; a release with any button value other
        ' than 1 or 2 still reaches the placement logic but leaves _mouseDown unchanged.
        If (e.button = 1) Then
            _mouseDown = False
        End If


        'ALGORITHME GERANT LE "CHEMIN" DE LA SOURIS POUR LES TRIANGLES DE TYPE "9"
        trg1 = 0
        ' These flags are not declared in this handler, so without this reset they would keep the
        ' results of an earlier release and could open a window or bump the counter for a piece
        ' that found no anchor.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values of this piece; each one is paired with the value read from a different
        ' neighbour when the calculations are displayed, for example chiffre1g (9) with chiffre2d
        ' in the first arrangement.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 5


        'ON VERIFIE LA POSSIBILITE D'INSERER LE TRIANGLE

        ' POSITION EN DESSOUS DU TRIANGLE

        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are tried as anchors here, giving 61 × 3 = 183
            ' candidate names, and each name is matched by scanning every control in Panel1.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then

                        ' A disabled control counts as placed, since this handler disables the
                        ' piece itself once it snaps. The height test rejects drops too low: with
                        ' socle1.Top at 500 and triangle1_1.Height at 50, the piece's Top must be
                        ' under 450.
                        If (ctrl.Enabled = False) And (triangle9_4.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the "triangle" prefix, so triangle12_3
                            ' gives couleur1 "coul12_3d". couleur1 is assigned before
                            ' couleur_triangle is called and couleur is tested after it, so the
                            ' three steps must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' Snap tolerance of ten pixels each way around the spot 30 pixels
                            ' right of the anchor: with the anchor at Top 100, Left 210, any drop
                            ' with Top 90 to 110 and Left 230 to 250 qualifies.
                            If (triangle9_4.Top - ctrl.Top <= 10) And (triangle9_4.Top - ctrl.Top >= -10) And (triangle9_4.Left - (ctrl.Left + 30) <= 10) And (triangle9_4.Left - (ctrl.Left + 30) >= -10) Then


                                ' Only couleur 3 or 4 accepts this join; any other value sends the
                                ' piece back to the position of triangle9_1 and ends the handler,
                                ' so no window opens and the counter is untouched.
                                If (couleur = 3) Or (couleur = 4) Then

                                    ' Same order rule as for couleur: chiffre is set, chiffrage is
                                    ' called, and chiffred is read right after into chiffre2d,
                                    ' which the display step pairs with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact anchor offset matters because the
                                    ' neighbour checks below compare coordinates with strict
                                    ' equality and would miss a piece left even one pixel off.
                                    triangle9_4.Top = ctrl.Top
                                    triangle9_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed for later searches. The
                                    ' loops do not stop after a snap, so a later matching control
                                    ' is still tested against the new position.
                                    triangle9_4.Enabled = False
                                    trg1 = 1

                                Else

                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next
            Next
        Next


        'POSITION A DROITE DU TRIANGLE
        If (trg1 = 1) Then

            ' Neighbour checks run only after a snap, because they use the snapped coordinates.
            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If (ctrl2.Enabled = False) Then
                                ' Here the neighbour's key takes the "g" suffix and only couleur 2
                                ' or 4 fits. A fitting neighbour feeds chiffre3g through chiffreg
                                ' and sets trd1.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact offset: a piece snapped at Left 240, Top 100 only matches
                                ' a disabled piece at Left 270, Top 100.
                                If (triangle9_4.Left + 30 = ctrl2.Left) And (triangle9_4.Top = ctrl2.Top) Then

                                    If (couleur = 2) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting after a snap re-enables the piece, since the
                                        ' snap disabled it, and exits before the display step.
                                        ' trg1 stays 1, but neither the window nor the counter is
                                        ' reached.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next

                Next

            Next


        End If


        '                    ' POSITION EN DESSOUS DU TRIANGLE

        If (trg1 = 1) Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' A neighbour exactly 53 pixels above at the same Left: a piece at
                                ' Top 153 matches one at Top 100. Only couleur 1 or 4 fits, with
                                ' the "b" suffix, and the value goes to chiffre4b.
                                If (triangle9_4.Top - 53 = ctrl3.Top) And (triangle9_4.Left = ctrl3.Left) Then

                                    If (couleur = 1) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check against placed pieces with even suffixes 2, 4 and 6. The name test
        ' excludes triangle9_4 itself, which is in this set and is disabled after a snap, so it
        ' would otherwise always match its own position. It runs whether or not trg1 was set.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If (ctrl4.Enabled = False) Then

                            If (triangle9_4.Top = ctrl4.Top) And (triangle9_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle9_4") Then

                                ' Dropping onto a spot already taken by a placed piece returns
                                ' this piece to the position of triangle9_1, re-enabled so it can
                                ' be dragged again, and nothing is displayed or counted.
                                triangle9_4.Enabled = True
                                triangle9_4.Top = triangle9_1.Top
                                triangle9_4.Left = triangle9_1.Left
                                triangle9_4.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' AFFICHAGE DE TOUS LES CALCULS


        If (trg1 = 1) Then

            ' The window is shown first and its fields are filled afterwards; every field left
            ' unset keeps whatever calculseul itself gives it.
            f1 = New calculseul()
            f1.Show()


            ' Operation 1 is addition, shown in neighbour-then-piece order: chiffre2d followed by
            ' chiffre1g.
            If (operation = 1) Then
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' Subtraction always puts the larger value first: with chiffre2d at 3, 3 > 9 fails
                ' and the window shows 9 - 3. When the values are equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If
                f1.signe1.Text = "-"
            ElseIf (operation = 3) Then

                Randomize()
                ' Randomize reseeds, and Int(2 * Rnd() + 1) yields 1 or 2 because Rnd is below 1:
                ' Rnd 0.2 gives 1.4, so 1 (neighbour first), and Rnd 0.7 gives 2.4, so 2 (piece
                ' value first).
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = "x"

            ElseIf (operation = 4) Then

                ' Division uses the same larger-first ordering as subtraction, with ":" as its
                ' sign.
                If (chiffre2d > chiffre1g) Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = ":"

            End If

            ' The second pair is filled only when the neighbour at Left + 30 was accepted; it
            ' pairs chiffre3g with chiffre1d (4), under the same four operation rules.
            If (trd1 = 1) Then

                If (operation = 1) Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"
                ElseIf (operation = 2) Then

                    If (chiffre3g > chiffre1d) Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre3g > chiffre1d) Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = ":"

                End If

            End If

            ' The third pair comes from the neighbour 53 pixels above and pairs chiffre4b with
            ' chiffre1h (5).
            If (trh1 = 1) Then
                If (operation = 1) Then
                    f1.chiffre5.Text = chiffre4b
                    f1.chiffre6.Text = chiffre1h
                    f1.signe3.Text = "+"
                ElseIf (operation = 2) Then

                    If (chiffre4b > chiffre1h) Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If

                    f1.signe3.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If

                    f1.signe3.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre4b > chiffre1h) Then
                        f1.chiffre5.Text = chiffre4b
                        f1.chiffre6.Text = chiffre1h
                    Else
                        f1.chiffre5.Text = chiffre1h
                        f1.chiffre6.Text = chiffre4b
                    End If

                    f1.signe3.Text = ":"

                End If
            End If


            ' A missing neighbour blanks its pair with "/" and disables resultat2, so that result
            ' cannot be entered.
            If (trd1 = 0) Then

                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False

            End If

            If (trh1 = 0) Then

                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False

            End If

            ' total is disabled only when both extra pairs are missing; with one neighbour found,
            ' total stays enabled.
            If (trd1 = 0) And (trh1 = 0) Then

                f1.total.Text = "/"
                f1.total.Enabled = False

            End If

            ' In multiple mode each shown operand gets a prefix, for example nombrechiffre 3 gives
            ' "3 x". m1 and m2 are always set, and m3 to m6 only for the pairs actually filled.
            If (chiffremultiple = 1) Then

                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If (trd1 = 1) Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If

                If (trh1 = 1) Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''ALGORITHME TRIANGLE RECTANGLE GAUCHE''''''''''''''''''''''''''''''''''''


        ' LE TRIANGLE SE SITUE A GAUCHE OU EST DEJA POSITIONNE

        If (trg1 = 0) Then

            ' Second arrangement, reached only when the first found no anchor: the same search,
            ' but the piece snaps 30 pixels to the left of the anchor.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False) And (triangle9_4.Top < socle1.Top - triangle1_1.Height) Then

                                ' The anchor's key uses the "g" suffix here and accepts couleur 2
                                ' or 4, mirroring the "d" suffix with 3 or 4 in the first
                                ' arrangement.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' With the anchor at Left 210, the target Left is 180, so drops
                                ' with Left 170 to 190 and Top within ten pixels of the anchor's
                                ' Top qualify.
                                If (triangle9_4.Top - ctrl.Top <= 10) And (triangle9_4.Top - ctrl.Top >= -10) And (triangle9_4.Left - (ctrl.Left - 30) <= 10) And (triangle9_4.Left - (ctrl.Left - 30) >= -10) Then


                                    If (couleur = 2) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_4.Top = ctrl.Top
                                        triangle9_4.Left = ctrl.Left - 30
                                        triangle9_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler; it is also never reset here, so it keeps 1
                                        ' after later releases.
                                        gauche = 1

                                    Else

                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            'POSITION A DROITE DU TRIANGLE
            If (trg2 = 1) Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then
                                    ' The neighbour sitting 30 pixels to the left is read with the
                                    ' "d" suffix and needs couleur 3 or 4; its value goes to
                                    ' chiffre3d.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact match: a piece at Left 180 needs a placed piece at
                                    ' Left 150 on the same Top.
                                    If (triangle9_4.Left - 30 = ctrl2.Left) And (triangle9_4.Top = ctrl2.Top) Then

                                        If (couleur = 3) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next

                Next


            End If

            ' POSITION EN DESSOUS DU TRIANGLE

            If (trg2 = 1) Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    ' Same above-neighbour rule as the first arrangement: exactly
                                    ' 53 pixels up, "b" suffix, couleur 1 or 4, filling chiffre4b.
                                    If (triangle9_4.Top - 53 = ctrl3.Top) And (triangle9_4.Left = ctrl3.Left) Then

                                        If (couleur = 1) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap check repeated for the position produced by this arrangement's snap, with
            ' the same self-exclusion by name.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If (triangle9_4.Top = ctrl4.Top) And (triangle9_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle9_4") Then

                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' AFFICHAGE DE TOUS LES CALCULS


            If (trg2 = 1) Then

                ' Pairs in this window: chiffre2g with chiffre1d (4), chiffre3d with chiffre1g
                ' (9), and chiffre4b with chiffre1h (5).
                f2 = New calculseul()
                f2.Show()

                If (operation = 1) Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' Larger first again: with chiffre2g at 7, 7 > 4 holds and the window shows 7
                    ' - 4.
                    If chiffre2g > chiffre1d Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If
                    f2.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    ' Reseeded coin flip giving 1 or 2; 1 keeps the neighbour's value first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre2g > chiffre1d) Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = ":"
                End If

                ' Second pair only when the neighbour at Left - 30 was accepted.
                If (trd2 = 1) Then
                    If (operation = 1) Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"
                    ElseIf (operation = 2) Then

                        If (chiffre3d > chiffre1g) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = ":"

                    End If

                End If

                ' Third pair only when the neighbour above was accepted; it reuses chiffre4b,
                ' which this release has just written.
                If (trh2 = 1) Then
                    If (operation = 1) Then
                        f2.chiffre5.Text = chiffre4b
                        f2.chiffre6.Text = chiffre1h
                        f2.signe3.Text = "+"
                    ElseIf (operation = 2) Then

                        If (chiffre4b > chiffre1h) Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If

                        f2.signe3.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If

                        f2.signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre4b > chiffre1h) Then
                            f2.chiffre5.Text = chiffre4b
                            f2.chiffre6.Text = chiffre1h
                        Else
                            f2.chiffre5.Text = chiffre1h
                            f2.chiffre6.Text = chiffre4b
                        End If

                        f2.signe3.Text = ":"

                    End If
                End If

                ' Placeholders and disabled result fields for the missing neighbour, as in the
                ' first window.
                If (trd2 = 0) Then

                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False

                End If

                If (trh2 = 0) Then

                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False

                End If

                If (trd2 = 0) And (trh2 = 0) Then

                    f2.total.Text = "/"
                    f2.total.Enabled = False

                End If


                ' Multiple-mode prefixes are applied only to the pairs actually filled, as in the
                ' first window.
                If (chiffremultiple = 1) Then

                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"

                    If (trd2 = 1) Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If

                    If (trh2 = 1) Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        'ALGORITHME DU TRIANGLE RECTANGLE HAUT 

        If (trg1 = 0) And (trg2 = 0) Then

            ' Third arrangement, tried only when neither side snap found an anchor: the piece
            ' snaps 53 pixels below an anchor at the same Left.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False) And (triangle9_4.Top < socle1.Top - triangle1_1.Height) Then

                                ' Anchor key with the "b" suffix; only couleur 1 or 4 fits, and
                                ' the value goes to chiffre2b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' With the anchor at Top 100, Left 210, a drop at Top 143 to 163
                                ' and Left 200 to 220 qualifies, and it snaps to Top 153, Left
                                ' 210.
                                If (triangle9_4.Top - ctrl.Top - 53 <= 10) And (triangle9_4.Top - ctrl.Top - 53 >= -10) And (triangle9_4.Left - ctrl.Left <= 10) And (triangle9_4.Left - ctrl.Left >= -10) Then


                                    If (couleur = 1) Or (couleur = 4) Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_4.Top = ctrl.Top + 53
                                        triangle9_4.Left = ctrl.Left
                                        triangle9_4.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            'VERIFICATION DU TRIANGLE A GAUCHE
            If (trg3 = 1) Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If (ctrl2.Enabled = False) Then
                                    ' The neighbour at Left - 30 uses the "d" suffix and needs
                                    ' couleur 3 or 4; it feeds chiffre3d and trd3.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle9_4.Left - 30 = ctrl2.Left) And (triangle9_4.Top = ctrl2.Top) Then

                                        If (couleur = 3) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next

                    Next

                Next


            End If

            ' VERIFICATION DU TRIANGLE A DROITE

            If (trg3 = 1) Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If (ctrl3.Enabled = False) Then

                                    ' The neighbour at Left + 30 uses the "g" suffix and needs
                                    ' couleur 2 or 4; it feeds chiffre4g and trh3 rather than an
                                    ' above neighbour.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' Exact match: a piece snapped at Left 210 needs a placed
                                    ' piece at Left 240 on the same Top.
                                    If (triangle9_4.Left + 30 = ctrl3.Left) And (triangle9_4.Top = ctrl3.Top) Then

                                        If (couleur = 2) Or (couleur = 4) Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next

                    Next

                Next

            End If

            'VERIFICATION DU TRIANGLE EN DESSOUS

            For h = 1 To 61

                ' Same overlap check, applied after the downward snap.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If (triangle9_4.Top = ctrl4.Top) And (triangle9_4.Left = ctrl4.Left) And (ctrl4.Name <> "triangle9_4") Then

                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' AFFICHAGE DES CALCULS 

            If (trg3 = 1) Then

                ' Pairs in this window: chiffre2b with chiffre1h (5), chiffre3d with chiffre1g
                ' (9), and chiffre4g with chiffre1d (4).
                f3 = New calculseul()
                f3.Show()


                'LOGIQUE CALCUL PREMIER RESULTAT
                If (operation = 1) Then
                    f3.chiffre1.Text = chiffre2b
                    f3.chiffre2.Text = chiffre1h
                    f3.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' With chiffre2b at 2, 2 > 5 fails and the window shows 5 - 2.
                    If chiffre2b > chiffre1h Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If
                    f3.signe1.Text = "-"

                ElseIf (operation = 3) Then

                    Randomize()
                    ' Same 1-or-2 draw; 2 puts chiffre1h first.
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If

                    f3.signe1.Text = "x"

                ElseIf (operation = 4) Then

                    If (chiffre2b > chiffre1h) Then
                        f3.chiffre1.Text = chiffre2b
                        f3.chiffre2.Text = chiffre1h
                    Else
                        f3.chiffre1.Text = chiffre1h
                        f3.chiffre2.Text = chiffre2b
                    End If

                    f3.signe1.Text = ":"
                End If

                'LOGIQUE CALCUL DEUXIEME RESULTAT
                If (trd3 = 1) Then
                    ' Addition keeps neighbour-then-piece order; the other operations follow the
                    ' same ordering rules as the first pair.
                    If (operation = 1) Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"
                    ElseIf (operation = 2) Then

                        If (chiffre3d > chiffre1g) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre3d > chiffre1g) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = ":"

                    End If

                End If

                'LOGIQUE CALCUL TROISIEME RESULTAT+
                If (trh3 = 1) Then
                    ' The third pair here comes from the neighbour at Left + 30, so trh3 refers to
                    ' that side rather than to a piece above.
                    If (operation = 1) Then
                        f3.chiffre5.Text = chiffre4g
                        f3.chiffre6.Text = chiffre1d
                        f3.signe3.Text = "+"
                    ElseIf (operation = 2) Then

                        If (chiffre4g > chiffre1d) Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If

                        f3.signe3.Text = "-"

                    ElseIf (operation = 3) Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If

                        f3.signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If (chiffre4g > chiffre1d) Then
                            f3.chiffre5.Text = chiffre4g
                            f3.chiffre6.Text = chiffre1d
                        Else
                            f3.chiffre5.Text = chiffre1d
                            f3.chiffre6.Text = chiffre4g
                        End If

                        f3.signe3.Text = ":"

                    End If
                End If

                ' Missing neighbours are blanked with "/" and their result fields disabled,
                ' exactly as in the other two windows.
                If (trd3 = 0) Then

                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False

                End If

                If (trh3 = 0) Then

                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False

                End If

                ' total is disabled only when neither extra neighbour was found.
                If (trd3 = 0) And (trh3 = 0) Then

                    f3.total.Text = "/"
                    f3.total.Enabled = False

                End If

                'AFFICHAGE RESULTAT POUR UN CALCUL MULTIPLE

                If (chiffremultiple = 1) Then

                    ' Prefixes for multiple mode, limited to the filled pairs by trd3 and trh3.
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"

                    If (trd3 = 1) Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If

                    If (trh3 = 1) Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' SORTIE DE L'INSERTION 

        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then

            ' No arrangement anchored, for example because the drop was below the height limit or
            ' no placed piece was within ten pixels, so the piece returns to the position of
            ' triangle9_1.
            triangle9_4.Top = triangle9_1.Top
            triangle9_4.Left = triangle9_1.Left

        End If


        ' COMPTEUR DE TRIANGLE
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then

            ' At most one flag can be set, so the counter rises by exactly one per successful
            ' placement; compteurtriangle is assigned directly to compteur.Text.
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If


    End Sub
End Class
