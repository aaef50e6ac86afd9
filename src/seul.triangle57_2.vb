' Handles the release of triangle57_2, a piece dragged over Panel1. It tries to snap the piece
' beside or under an already placed triangle, then opens a calculseul window with one arithmetic
' row per matching edge. Placed pieces are the disabled controls named triangleN_M. Each candidate
' edge is looked up by putting a name in couleur1 or chiffre, calling couleur_triangle or
' chiffrage, and reading couleur or chiffred/chiffreg/chiffreb, so these form-level fields carry
' the data between the calls. Three placements are tried in order: right of a neighbor, then left
' of one, then under one, and each runs only if the earlier ones did not snap. After a snap the
' remaining sides are checked for exact neighbors, and an overlap with an even-suffix triangle
' cancels the move. A rejected drop sends the piece back to triangle57_1's position, and an
' accepted one increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle57_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_2.MouseUpEvent
        ' The right button swaps triangle57_2 for triangle57_3. The placement checks below do not
        ' run for triangle57_2 afterwards.
        If e.button = 2 Then
            triangle57_2.Visible = False
            triangle57_3.Visible = True
            ' BringToFront raises triangle57_3 in the z-order so it is drawn above the other
            ' controls in its container.
            triangle57_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears _mouseDown. A release of any button other than 1 or 2
            ' still runs all the placement checks below, with _mouseDown left as it was.
            _mouseDown = False

        End If
        ' All nine flags are cleared because they outlive the call. A flag left over from the
        ' previous drop would otherwise skip a pass, or add a row to the calculation form for a
        ' neighbor that is not there.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' Fixed values of triangle57_2's own edges. chiffre1g is paired with a neighbor to its
        ' left, chiffre1d with one to its right, and chiffre1h with the piece above it.
        chiffre1g = 3 : chiffre1d = 6 : chiffre1h = 1
        ' First pass: snap triangle57_2 just to the right of a placed piece. Names triangle1_1 to
        ' triangle61_5 with odd suffixes 1, 3 and 5 are built, and each one is found by scanning
        ' every control of Panel1. That is 61 × 3 = 183 full scans per pass.
        For a = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
            For b = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A piece counts as placed when it is disabled. Snapping is only
                        ' considered while triangle57_2's Top is above socle1.Top minus the height
                        ' of triangle1_1; a drop lower than that falls through every pass and is
                        ' sent back at the end.
                        If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. couleur_triangle is then called with
                            ' this name in couleur1, and couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels around the spot 30 pixels right of ctrl,
                            ' at the same height. Example: ctrl at Left 100, Top 200 and
                            ' triangle57_2 at Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 =
                            ' −5, both in range, so the piece snaps to (130, 200).
                            If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left + 30) <= 10 And triangle57_2.Left - (ctrl.Left + 30) >= -10 Then


                                ' The neighbor's right edge accepts couleur 2 or 4. Any other
                                ' value inside the window rejects the drop at once, returning the
                                ' piece to triangle57_1's position before any counter or form is
                                ' touched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage receives the same edge name through chiffre, and
                                    ' its result comes back in chiffred; it is kept as chiffre2d
                                    ' for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle57_2.Top = ctrl.Top
                                    triangle57_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle57_2 as placed, the same mark the
                                    ' scans here test for on other pieces. It also makes the piece
                                    ' itself appear in the even-suffix overlap scan, which
                                    ' excludes it by name.
                                    triangle57_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second check after a right-of snap: look for a placed piece exactly 30 pixels further
        ' right at the same Top. Exact equality works because triangle57_2 now sits on coordinates
        ' copied from a placed piece.
        If trg1 = 1 Then
            For c = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                For d = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with triangle57_2 at (130, 200), only a placed piece at
                                ' Left 160, Top 200 matches.
                                If triangle57_2.Left + 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                    ' That neighbor's left edge must be couleur 3 or 4. Otherwise
                                    ' the piece goes back and is re-enabled so it can be dragged
                                    ' again; a match stores chiffre3g for row 2.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check: a placed piece 53 pixels above at the same Left, read by its bottom edge.
        ' Any couleur from 1 to 4 is accepted, and any other value rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                For g = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: with triangle57_2 at Top 253, Left 130, the piece at
                                ' Top 200, Left 130 is the one above.
                                If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffix names _2, _4 and _6. If a placed one sits at exactly
        ' the same Top and Left, the drop is cancelled and the piece is re-enabled. It runs even
        ' when this pass did not snap; triangle57_2 is excluded by name because it is itself
        ' disabled after a snap.
        For h = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
            For i = 2 To 6 Step 2 'abaissement de ligne inutile (ici un seul niveau d'abaissement )
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                triangle57_2.Enabled = True
                                triangle57_2.Top = triangle57_1.Top
                                triangle57_2.Left = triangle57_1.Left
                                triangle57_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' lance le calcul dans la fenpetre latrale 
        If trg1 = 1 Then
            ' Only a snapped drop opens a calculseul instance, and a new one is created on each
            ' accepted drop. valide.Text is set to 1 and Timer2 started alongside it, then the
            ' rows are filled from the edge pairs found above.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            ' place les chiffres droite Gauche Haut  Simple
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example: chiffre2d 2 and chiffre1g 3 fail 2 > 3, so the form shows 3 − 2 rather
                ' than 2 − 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd() + 1)
                ' is 1 or 2 and picks the factor order at random; each multiplication row below
                ' draws its own order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

                ' place les chiffres droite Gauche Haut multiple
            End If
            ' Row 2 uses the right neighbor: its left value chiffre3g against chiffre1d, with the
            ' same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"

                End If
            End If
            ' Row 3 uses the piece above: its bottom value chiffre4b against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = ":"

                End If
            End If
            ' masque les lignes en fonction du nombre multiple
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, both operands of every filled row are prefixed by
            ' nombrechiffre & " x". Row 1 is always filled in this branch, so m1 and m2 are set
            ' unconditionally.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If


        ' Second pass, run only if the first did not snap: try the spot 30 pixels left of a placed
        ' piece. That neighbor's left edge (couleur 3 or 4) meets triangle57_2's right value.
        If trg1 = 0 Then
            For a = 1 To 61 ' 1er octogone translation sur le quadrill dans le sens horizontal droite gauche
                For b = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and triangle57_2 at Left 65,
                                ' Top 208 give 65 − 70 = −5 and 8, so the piece snaps to (70,
                                ' 200).
                                If triangle57_2.Top - ctrl.Top <= 10 And triangle57_2.Top - ctrl.Top >= -10 And triangle57_2.Left - (ctrl.Left - 30) <= 10 And triangle57_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_2.Top = ctrl.Top
                                        triangle57_2.Left = ctrl.Left - 30
                                        triangle57_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this pass.
                                        gauche = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here the right side is already taken, so the extra neighbor searched is 30 pixels to
            ' the left. It is matched by its right edge (couleur 2 or 4) and stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                    For d = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is checked as in the first pass and writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 ' 2eme translation sur le quadrill dans le sens horizontal droite gauche
                    For g = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle57_2.Top - 53 = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap cancel as after the first pass. It also runs when this pass did not
            ' snap, before the third pass is tried.
            For h = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                For i = 2 To 6 Step 2 'abaissement de ligne inutile (ici un seul niveau d'abaissement )
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                    triangle57_2.Enabled = True
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 now pairs chiffre2g, the right neighbor's value, with chiffre1d. Row 2 pairs
            ' the left neighbor's chiffre3d with chiffre1g, and row 3 is as in the first pass.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1
                'place les chiffres gauche Simple CHIFFRES GAUCHE
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If
                ' place les chiffres gauches and droite  multiple
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If
                End If
                'place les hauts  
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If
                ' masque les moyens en fonction du nombre multiple()
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' Same masking as in the first pass, driven by trd2 and trh2.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If


        ' Third pass, run only if neither side snap worked: place triangle57_2 under a placed
        ' piece, 53 pixels lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then ' recherche sur la ligne 2 

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and triangle57_2 at Left 104,
                                ' Top 250 give 250 − 200 − 53 = −3 and 4, both in range, so the
                                ' piece snaps to (100, 253).
                                If triangle57_2.Top - ctrl.Top - 53 <= 10 And triangle57_2.Top - ctrl.Top - 53 >= -10 And triangle57_2.Left - ctrl.Left <= 10 And triangle57_2.Left - ctrl.Left >= -10 Then

                                    ' The bottom edge of the piece above accepts couleur 1 to 4.
                                    ' chiffre2b is paired with chiffre1h in row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle57_2.Top = ctrl.Top + 53
                                        triangle57_2.Left = ctrl.Left
                                        triangle57_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece hanging below, both sides are checked. The left neighbor is read by
            ' its right edge (couleur 2 or 4) into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                    For d = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle57_2.Left - 30 = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbor is read by its left edge (couleur 3 or 4) into chiffre4g. Unlike
            ' the first two passes, row 3 therefore pairs chiffre4g with chiffre1d, not chiffre4b
            ' with chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                    For g = 1 To 5 Step 2 'translation sur le quadrill dans le sens vertical haut bas
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle57_2.Left + 30 = ctrl3.Left And triangle57_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap cancel as in the other passes, checked after both side neighbors.
            For h = 1 To 61 ' translation sur le quadrill dans le sens horizontal droite gauche
                For i = 2 To 6 Step 2 'abaissement de ligne inutile (ici un seul niveau d'abaissement )
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left And ctrl4.Name <> "triangle57_2" Then
                                    triangle57_2.Enabled = True
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 is the piece above (chiffre2b with chiffre1h), row 2 the left neighbor
            ' (chiffre3d with chiffre1g), and row 3 the right neighbor (chiffre4g with chiffre1d).
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1
                'place les chiffres gauche sim
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = ":"

                    End If
                End If
                ' Masking as before, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' No pass snapped, including drops outside every window or below the socle line, so the
        ' piece returns to triangle57_1's position. Enabled is untouched here, since only a snap
        ' disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_2.Top = triangle57_1.Top
            triangle57_2.Left = triangle57_1.Left

        End If
        ' Each accepted placement adds one to compteurtriangle, shown in compteur. Drops cancelled
        ' by a colour or overlap check exit earlier and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
