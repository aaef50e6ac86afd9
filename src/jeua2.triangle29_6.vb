' Handles the release of the draggable piece triangle29_6 on Panel1. A right click swaps it for
' triangle29_1. A normal release tries to snap it beside a placed piece, then builds arithmetic
' exercises from the edge numbers that touch. Three placement passes run in order (to the right of
' a placed piece, to its left, then below it), and each later pass runs only when no earlier pass
' snapped the piece. Each pass scans control names of the form triangle{n}_{odd} for the anchor
' and its neighbours. It sets couleur1 and calls couleur_triangle before testing couleur, sets
' chiffre and calls chiffrage to read an edge number, and records hits in the trg/trd/trh flags. A
' rejected colour or an overlap with an even-suffixed piece sends the piece back to triangle29_1's
' position and returns early; an accepted snap opens a calculseul form and raises the placed-piece
' counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on any button release over triangle29_6. Value 2 (right button) and value 1 (left
    ''' button) are handled specially. Every button other than 2 goes on to the placement logic.
    ''' </summary>
    Private Sub triangle29_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle29_6.MouseUpEvent

        ' Right click toggles to the companion piece: this one is hidden and triangle29_1 shown on
        ' top. Nothing else runs, so there is no snap, no form and no counter change.
        If e.button = 2 Then
            triangle29_6.Visible = False
            triangle29_1.Visible = True
            triangle29_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with another non-right button leaves
        ' that flag as it was but still attempts placement.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine hit flags are cleared on every release. trg marks the anchor snap and trd/trh
        ' the two extra neighbours, with suffix 1, 2 or 3 naming the pass. Left-over values from
        ' an earlier drop would skip passes or fill a form with stale pairs.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this piece: 7 on its left edge, 3 on its right and 3 on its top.
        ' Each is paired with the number read from whichever placed edge it ends up touching.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 3

        'triangle gauche 1
        a = 1
        ' Pass 1 looks for a placed piece whose right edge the dropped piece touches. Names
        ' triangle1_1 to triangle61_5 with suffixes 1, 3 and 5 are tried, 183 names in all.
        Do While a <= 61
            b = 1
            Do While b <= 5
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is compared with every control in Panel1, so a name that
                ' matches no control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only disabled controls count as placed pieces. An anchor is looked for
                        ' only while the dropped piece's Top is more than one triangle1_1.Height
                        ' above socle1's Top, so a drop lower than that never anchors in this
                        ' pass.
                        If ctrl.Enabled = False And triangle29_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. The final letter picks the edge: d
                            ' right, g left, b bottom.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the dropped piece must be within 10 pixels of the
                            ' anchor's Top and within 10 pixels of a spot 30 pixels right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and a drop at Left 135,
                            ' Top 195 give 135 - 130 = 5 and 195 - 200 = -5, both inside, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And triangle29_6.Left - (ctrl.Left + 30) <= 10 And triangle29_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts a neighbour on this edge. Any other
                                ' value on an anchor within the window sends the piece back and
                                ' ends the handler, so no form opens and the counter is untouched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is set to the same edge
                                    ' name. Its right-edge result chiffred is saved as chiffre2d,
                                    ' the partner of this piece's left-edge 7.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the piece exactly, and disabling it marks it
                                    ' as placed. The scan keeps going after a snap, so later
                                    ' anchors are compared against the snapped position.
                                    triangle29_6.Top = ctrl.Top
                                    triangle29_6.Left = ctrl.Left + 30
                                    triangle29_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Reject path: the piece is moved onto triangle29_1's
                                    ' coordinates.
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
                ' A step of 2 keeps the suffix odd: 1, 3, 5, and then 7 ends the inner loop.
                b = b + 2
            Loop
            a = a + 1

        Loop
        'triangle droite 1
        If trg1 = 1 Then
            ' Once the piece is anchored, this looks for a placed piece touching its right edge,
            ' exactly 30 pixels further right at the same Top. The test uses exact equality rather
            ' than a window, so it depends on the snap having just set an exact position.
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle29_6.Left + 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                    ' couleur 1 or 4 accepts the neighbour's left edge. Its number
                                    ' goes to chiffre3g and pairs with this piece's right-edge 3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A clashing neighbour undoes the snap. The piece returns
                                        ' to triangle29_1's position and is enabled again so it
                                        ' can be dragged. The early exit skips the form and the
                                        ' counter even though trg1 is already 1.
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next

                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If


        'triangle haut 1 
        If trg1 = 1 Then
            ' Top check: a placed piece whose Top is exactly 53 pixels higher at the same Left,
            ' read through its b edge. couleur 3 or 4 accepts it, and its number goes to chiffre4b
            ' for pairing with this piece's top-edge 3.
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Same rollback as for a clashing right neighbour.
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        triangle29_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        'triangle point 1

        h = 1
        ' Overlap guard, run whether or not pass 1 snapped. Even-suffixed names (2, 4 and 6) are
        ' scanned, and any disabled one at exactly the same Top and Left sends the piece back.
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle29_6 has an even suffix and is disabled after a snap, so its
                            ' own name is excluded here; otherwise it would always collide with
                            ' itself.
                            If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                ' Enabled is set both before and after the move, leaving the piece
                                ' draggable. The exit skips the later passes, the form and the
                                ' counter.
                                triangle29_6.Enabled = True
                                triangle29_6.Top = triangle29_1.Top
                                triangle29_6.Left = triangle29_1.Left
                                triangle29_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop
        'ouverture resultat calcul

        If trg1 = 1 Then
            ' A new calculseul form is shown for each accepted drop, and its labels are filled
            ' afterwards. chiffre1/chiffre2/signe1 hold the anchor pair, chiffre3/chiffre4/signe2
            ' the right-neighbour pair, and chiffre5/chiffre6/signe3 the top pair.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value
            ' leaves the first pair's labels as the form created them.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. Example: chiffre2d 5 and chiffre1g
                ' 7 make 5 > 7 false, so the form shows 7 - 5. Equal values take the Else branch
                ' and show the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Randomize reseeds from the system timer,
                ' and Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even
                ' odds.
                Randomize()
                mul = Int((2 * Rnd() + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the larger number first, the same ordering rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If
            ' The second row is filled only when a right neighbour was accepted. It pairs that
            ' neighbour's chiffre3g with this piece's right-edge chiffre1d, using the same sign
            ' and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"

                End If
            End If

            ' Third row: the piece above (chiffre4b) against this piece's top-edge chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"

                End If
            End If
            ' A missing right neighbour fills its row with "/" and disables that row's result box.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False

            End If
            ' A missing top neighbour fills the third row with "/" and disables its result box.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If
            ' With neither extra pair, the total box is blanked and disabled too, leaving only the
            ' first row's result box enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each row in use read nombrechiffre
            ' followed by " x". Rows 2 and 3 get them only when their pair exists.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"

                End If
            End If


        End If


        'triangle gauche 2


        If trg1 = 0 Then
            ' Pass 2 is tried only if pass 1 found no anchor. The dropped piece must be within 10
            ' pixels of a spot 30 pixels left of a placed piece, and that piece's left (g) edge
            ' must have couleur 1 or 4. Its number becomes chiffre2g, paired with this piece's
            ' right-edge chiffre1d.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle29_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and a drop at Left 62, Top
                                ' 208 give 62 - 70 = -8 and 208 - 200 = 8, both within 10, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle29_6.Top - ctrl.Top <= 10 And triangle29_6.Top - ctrl.Top >= -10 And triangle29_6.Left - (ctrl.Left - 30) <= 10 And triangle29_6.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle29_6.Top = ctrl.Top
                                        triangle29_6.Left = ctrl.Left - 30
                                        triangle29_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this pass and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next

                    b = b + 2
                Loop
                a = a + 1

            Loop

            'triangle droite 2
            If trg2 = 1 Then
                ' Second neighbour for pass 2: a placed piece exactly 30 pixels to the left at the
                ' same Top, read through its d edge with couleur 2 or 4. Its number goes to
                ' chiffre3d and pairs with this piece's left-edge 7.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If




            'triangle haut 2 
            If trg2 = 1 Then
                ' The top neighbour for pass 2 uses the same 53-pixel test and b edge as pass 1,
                ' and it writes the same chiffre4b.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle29_6.Top - 53 = ctrl3.Top And triangle29_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            'triangle point 2

            h = 1
            ' Same overlap guard as pass 1, run after pass 2 whether or not that pass snapped.
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            'ouverture resultat calcul
            If trg2 = 1 Then
                ' Form for pass 2: chiffre2g against chiffre1d, chiffre3d against chiffre1g, and
                ' chiffre4b against chiffre1h. The sign, ordering and "/" rules match the first
                ' form.
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"

                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If
                ' Rows without an accepted neighbour are blanked and their result boxes disabled,
                ' as in the first form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Multiplier labels follow the same row rules as in the first form.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If


        'triangle gauche 3


        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 is tried only when neither side snap happened. The dropped piece goes under a
            ' placed piece, 53 pixels below it at the same Left, and that piece's bottom (b) edge
            ' must have couleur 3 or 4. Its number becomes chiffre2b, paired with this piece's
            ' top-edge chiffre1h.
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The same limit relative to socle1 as in the other passes applies to
                            ' the anchor search.
                            If ctrl.Enabled = False And triangle29_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and a drop at Left 95, Top
                                ' 260 give 260 - 200 - 53 = 7 and 95 - 100 = -5, both within 10,
                                ' so the piece snaps to Top 253, Left 100.
                                If triangle29_6.Top - ctrl.Top - 53 <= 10 And triangle29_6.Top - ctrl.Top - 53 >= -10 And (triangle29_6.Left - ctrl.Left <= 10 And triangle29_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is placed 53 pixels below the anchor's Top,
                                        ' the same vertical offset the top-neighbour checks look
                                        ' for.
                                        triangle29_6.Top = ctrl.Top + 53
                                        triangle29_6.Left = ctrl.Left
                                        triangle29_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle29_6.Top = triangle29_1.Top
                                        triangle29_6.Left = triangle29_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            'triangle droite 3
            If trg3 = 1 Then
                ' Left neighbour for pass 3: exactly 30 pixels left at the same Top, read through
                ' its d edge with couleur 2 or 4, stored in chiffre3d.
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle29_6.Left - 30 = ctrl2.Left And triangle29_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If

            'triangle haut 3 
            If trg3 = 1 Then
                ' This check looks to the right, not above. It wants a placed piece exactly 30
                ' pixels right at the same Top, read through its g edge with couleur 1 or 4. Its
                ' number goes to chiffre4g and pairs with this piece's right-edge chiffre1d.
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle29_6.Left + 30 = ctrl3.Left And triangle29_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle29_6.Top = triangle29_1.Top
                                            triangle29_6.Left = triangle29_1.Left
                                            triangle29_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            'triangle point 3

            h = 1
            ' Overlap guard for pass 3, identical to the other two.
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle29_6.Top = ctrl4.Top And triangle29_6.Left = ctrl4.Left And ctrl4.Name <> "triangle29_6" Then
                                    triangle29_6.Enabled = True
                                    triangle29_6.Top = triangle29_1.Top
                                    triangle29_6.Left = triangle29_1.Left
                                    triangle29_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop

            'ouverture resultat calcul
            If trg3 = 1 Then
                ' Form for pass 3: chiffre2b against chiffre1h, chiffre3d against chiffre1g, and
                ' chiffre4g against chiffre1d.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd() + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd() + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If
                ' Row blanking for pass 3 follows the same rules as the other forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        ' No pass snapped, so the piece goes back to triangle29_1's position. No pass disabled it,
        ' so its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle29_6.Top = triangle29_1.Top
            triangle29_6.Left = triangle29_1.Left
        End If
        'compteuur de triangle

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
