' Handles the mouse release on the picture tile triangle40_4 and decides whether the tile may stay
' where it was dropped on Panel1. It searches the panel for tiles already fixed on the board,
' which are disabled controls named triangle<n>_<1|3|5>. It snaps triangle40_4 beside or below a
' fitting one, tests its two other neighbours the same way, and rejects a spot already held by a
' disabled triangle<n>_<2|4|6> tile. Side codes and numbers are read back from the shared fields
' couleur and chiffre* after couleur_triangle and chiffrage are called, with the key placed first
' in couleur1 or chiffre. A rejection sends the tile back to triangle40_1's position; an accepted
' drop opens a calculseul window holding one to three operations and raises the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tries three placements in a fixed order: to the right of a placed tile, then to its left,
    ''' then below it. Each later attempt runs only when the earlier ones left their trg flag at 0.
    ''' All state lives in form-level fields (trg*, trd*, trh*, chiffre*, couleur, operation, mul),
    ''' so every drop must reset the flags first, as the code below does.
    ''' </summary>
    Private Sub triangle40_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_4.MouseUpEvent
        ' Right button shows the holder tile triangle40_5 in place of this one. The placement checks
        ' below do not run after it.
        If e.button = 2 Then 'affichage du holder
            triangle40_4.Visible = False
            triangle40_5.Visible = True
            ' BringToFront keeps triangle40_5 above any overlapping control in the panel.
            triangle40_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared _mouseDown flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 mark the anchor found by attempt 1, 2 or 3. trd* and trh* mark the
        ' two extra neighbours of that attempt. Later tests read these flags as 0 or 1, so values
        ' left over from a previous drop would build a formula or count a placement that did not
        ' happen.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's own sides. chiffre1g is paired with a
        ' neighbour's d number, chiffre1d with a neighbour's g number and chiffre1h with a
        ' neighbour's b number, in every attempt and row.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 8

        ' Attempt 1 scans 61 x 3 = 183 names, using only the odd suffixes 1, 3 and 5. For each
        ' name it walks the whole Panel1.Controls collection, so the cost grows with both counts.
        ' A disabled control is taken as a tile already fixed on the board.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names are built as triangle<a>_<b>, so a tile numbered outside 1..61 or carrying
                ' another suffix is never considered here.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Placement is considered only while triangle40_4's Top is above
                        ' socle1.Top minus the height of triangle1_1. A lower drop leaves trg1 at
                        ' 0 and falls through to the other attempts.
                        If ctrl.Enabled = False And triangle40_4.Top() < socle1.Top - triangle1_1.Height() Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. The final letter selects the
                            ' neighbour's side (d here, g or b elsewhere). couleur is read right
                            ' after couleur_triangle returns, so couleur1 must be set before the
                            ' call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window: the drop must lie within 10 units, on each axis, of
                            ' the spot 30 to the right of the placed tile. Example: a placed tile
                            ' at Left 100, Top 200 and a drop at Left 135, Top 195 give 135 - 130
                            ' = 5 and 195 - 200 = -5. Both are inside the window, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle40_4.Top() - ctrl.Top() <= 10 And triangle40_4.Top() - ctrl.Top() >= -10 And triangle40_4.Left() - (ctrl.Left + 30) <= 10 And triangle40_4.Left() - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 3 and 4 are accepted on the anchor's d side. Any
                                ' other code sends the tile back and ends the handler without
                                ' counting a placement.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with the same key, and the number of
                                    ' that side is read from chiffred. It is kept in chiffre2d for
                                    ' row 1 of the formula.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and sets Left exactly 30
                                    ' further right. The exact-equality neighbour tests below rely
                                    ' on these coordinates.
                                    triangle40_4.Top = ctrl.Top()
                                    triangle40_4.Left() = ctrl.Left() + 30
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' scans use to recognise fixed tiles. It also makes
                                    ' triangle40_4 visible to the later overlap scans, which is
                                    ' why those scans exclude its own name.
                                    triangle40_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code returns the tile to triangle40_1's position and
                                    ' skips all remaining checks.
                                    triangle40_4.Top = triangle40_1.Top()
                                    triangle40_4.Left() = triangle40_1.Left()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With an anchor found, this looks for a placed tile exactly 30 to the right of
        ' triangle40_4 at the same Top. Exact equality is used because the snap has already
        ' aligned triangle40_4 to the anchor's coordinates.
        If trg1 = 1 Then 'TRIANGLE DE GAUCHE
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle40_4.Left() + 30 = ctrl2.Left() And triangle40_4.Top() = ctrl2.Top() Then
                                    ' The neighbour's g code must be 1 or 4. A neighbour that is
                                    ' present but carries another code undoes the whole placement:
                                    ' the tile moves back and is re-enabled, because the snap
                                    ' disabled it. Having no neighbour at all just leaves trd1 at
                                    ' 0.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds row 2 of the formula.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top()
                                        triangle40_4.Left() = triangle40_1.Left()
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

        ' Checks for a placed tile exactly 53 above triangle40_4 at the same Left. Its b code must
        ' be 2 or 4, and its number becomes chiffre4b for row 3.
        If trg1 = 1 Then 'TRIANGLE DU HAUT
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: triangle40_4 snapped at Top 200 matches only a placed
                                ' tile whose Top is exactly 147 and whose Left equals its own.
                                If triangle40_4.Top() - 53 = ctrl3.Top() And triangle40_4.Left() = ctrl3.Left() Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top()
                                        triangle40_4.Left() = triangle40_1.Left()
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

        ' This overlap test runs whether or not attempt 1 succeeded. A disabled tile with an even
        ' suffix (2, 4 or 6) at exactly triangle40_4's position, other than triangle40_4 itself,
        ' means the spot is taken. The tile is then returned and re-enabled before anything is
        ' counted or a formula is built.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle40_4.Top() = ctrl4.Top() And triangle40_4.Left() = ctrl4.Left() And ctrl4.Name <> "triangle40_4" Then
                                triangle40_4.Enabled = True
                                triangle40_4.Top = triangle40_1.Top()
                                triangle40_4.Left() = triangle40_1.Left()
                                triangle40_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds a new calculseul window for attempt 1. Row 1 pairs the anchor's chiffre2d with
        ' chiffre1g. Row 2 (chiffre3/chiffre4) pairs the right neighbour's chiffre3g with
        ' chiffre1d, and row 3 (chiffre5/chiffre6) pairs the upper neighbour's chiffre4b with
        ' chiffre1h. operation chooses the sign for all rows.
        If trg1 = 1 Then 'CREATION DE LA FORMULE
            Dim oper1 As calculseul = New calculseul
            ' The window is shown first, and the Text assignments below fill it while it is
            ' already visible.
            oper1.Show()
            ' For addition the anchor's number always comes first.
            If operation = 1 Then
                oper1.chiffre1.Text = chiffre2d
                oper1.chiffre2.Text = chiffre1g
                oper1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    oper1.chiffre1.Text = chiffre2d
                    oper1.chiffre2.Text = chiffre1g
                Else
                    oper1.chiffre1.Text = chiffre1g
                    oper1.chiffre2.Text = chiffre2d
                End If
                oper1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd returns a value in [0, 1),
                ' so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or 2 with equal chance.
                ' Randomize without an argument reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    oper1.chiffre1.Text = chiffre2d
                    oper1.chiffre2.Text = chiffre1g
                Else
                    oper1.chiffre1.Text = chiffre1g
                    oper1.chiffre2.Text = chiffre2d
                End If
                oper1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    oper1.chiffre1.Text = chiffre2d
                    oper1.chiffre2.Text = chiffre1g
                Else
                    oper1.chiffre1.Text = chiffre1g
                    oper1.chiffre2.Text = chiffre2d
                End If
                oper1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right neighbour was accepted, using the same four cases
            ' on operation with chiffre3g against chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    oper1.chiffre3.Text = chiffre3g
                    oper1.chiffre4.Text = chiffre1d
                    oper1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        oper1.chiffre3.Text = chiffre3g
                        oper1.chiffre4.Text = chiffre1d
                    Else
                        oper1.chiffre3.Text = chiffre1d
                        oper1.chiffre4.Text = chiffre3g
                    End If
                    oper1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oper1.chiffre3.Text = chiffre3g
                        oper1.chiffre4.Text = chiffre1d
                    Else
                        oper1.chiffre3.Text = chiffre1d
                        oper1.chiffre4.Text = chiffre3g
                    End If
                    oper1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        oper1.chiffre3.Text = chiffre3g
                        oper1.chiffre4.Text = chiffre1d
                    Else
                        oper1.chiffre3.Text = chiffre1d
                        oper1.chiffre4.Text = chiffre3g
                    End If
                    oper1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when an upper neighbour was accepted, with chiffre4b against
            ' chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    oper1.chiffre5.Text = chiffre4b
                    oper1.chiffre6.Text = chiffre1h
                    oper1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        oper1.chiffre5.Text = chiffre4b
                        oper1.chiffre6.Text = chiffre1h
                    Else
                        oper1.chiffre5.Text = chiffre1h
                        oper1.chiffre6.Text = chiffre4b
                    End If
                    oper1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oper1.chiffre5.Text = chiffre4b
                        oper1.chiffre6.Text = chiffre1h
                    Else
                        oper1.chiffre5.Text = chiffre1h
                        oper1.chiffre6.Text = chiffre4b
                    End If
                    oper1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        oper1.chiffre5.Text = chiffre4b
                        oper1.chiffre6.Text = chiffre1h
                    Else
                        oper1.chiffre5.Text = chiffre1h
                        oper1.chiffre6.Text = chiffre4b
                    End If
                    oper1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour blanks its row with "/" and disables that row's result control.
            If trd1 = 0 Then
                oper1.chiffre3.Text = "/"
                oper1.chiffre4.Text = "/"
                oper1.resultat2.Text = "/"
                oper1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                oper1.chiffre5.Text = "/"
                oper1.chiffre6.Text = "/"
                oper1.resultat3.Text = "/"
                oper1.resultat3.Enabled = False
            End If

            ' The total stays active whenever at least one extra row exists. With only row 1
            ' filled, it is blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                oper1.total.Text = "/"
                oper1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix, so nombrechiffre 10 gives "10 x". The labels of rows 2
            ' and 3 are set only when those rows were filled.
            If chiffremultiple = 1 Then
                oper1.m1.Text = nombrechiffre & " x"
                oper1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    oper1.m3.Text = nombrechiffre & " x"
                    oper1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    oper1.m5.Text = nombrechiffre & " x"
                    oper1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Attempt 2 runs only when attempt 1 found no anchor. The drop must fall within 10 units
        ' of the spot 30 to the left of a placed odd-suffix tile, still above the socle1 limit.
        If trg1 = 0 Then 'TRIANGLE DE DROITE
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top() < socle1.Top - triangle1_1.Height() Then
                                ' The anchor here touches this tile through its g side, so the key
                                ' ends in g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a placed tile at Left 100, Top 200 and a drop at Left
                                ' 65, Top 208 give 65 - 70 = -5 and 208 - 200 = 8. Both are within
                                ' 10, so the tile snaps to Left 70, Top 200.
                                If triangle40_4.Top() - ctrl.Top() <= 10 And triangle40_4.Top() - ctrl.Top() >= -10 And triangle40_4.Left() - (ctrl.Left() - 30) <= 10 And triangle40_4.Left() - (ctrl.Left() - 30) >= -10 Then
                                    ' The anchor's g code must be 1 or 4. Its number goes to
                                    ' chiffre2g, and gauche is set to 1 together with trg2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_4.Top = ctrl.Top()
                                        triangle40_4.Left() = ctrl.Left() - 30
                                        triangle40_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in attempt 1, a wrong code on the anchor returns the
                                        ' tile and ends the handler.
                                        triangle40_4.Top = triangle40_1.Top()
                                        triangle40_4.Left() = triangle40_1.Left()
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile exactly 30 to the left of triangle40_4 at the same Top. Its
            ' d code must be 3 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then 'TRIANGLE DE GAUCHE
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle40_4.Left() - 30 = ctrl2.Left() And triangle40_4.Top() = ctrl2.Top() Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A present neighbour with a wrong code cancels the
                                            ' snap: the tile moves back and is re-enabled.
                                            triangle40_4.Top = triangle40_1.Top()
                                            triangle40_4.Left() = triangle40_1.Left()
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

            ' Runs the same upper-neighbour check as attempt 1: a tile exactly 53 above, with b
            ' code 2 or 4. chiffre4b is shared with attempt 1, which is harmless because only one
            ' attempt can reach its formula per drop.
            If trg2 = 1 Then 'TRIANGLE DU HAUT
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle40_4.Top() - 53 = ctrl3.Top() And triangle40_4.Left() = ctrl3.Left() Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top()
                                            triangle40_4.Left() = triangle40_1.Left()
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

            ' Overlap test for attempt 2. It is reached only when attempt 1 failed, and it runs
            ' even if trg2 stayed 0.
            For h = 1 To 61 'test BIEN terminé
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_4.Top() = ctrl4.Top() And triangle40_4.Left() = ctrl4.Left() And ctrl4.Name <> "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top()
                                    triangle40_4.Left() = triangle40_1.Left()
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Formula for attempt 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The per-operation ordering
            ' rules match attempt 1.
            If trg2 = 1 Then 'CREATION DE LA FORMULE
                Dim oper2 As calculseul = New calculseul
                oper2.Show()

                If operation = 1 Then
                    oper2.chiffre1.Text = chiffre2g
                    oper2.chiffre2.Text = chiffre1d
                    oper2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 9 and chiffre1d 8 give 9 - 8, while chiffre2g 5 gives 8 -
                    ' 5.
                    If chiffre2g > chiffre1d Then
                        oper2.chiffre1.Text = chiffre2g
                        oper2.chiffre2.Text = chiffre1d
                    Else
                        oper2.chiffre1.Text = chiffre1d
                        oper2.chiffre2.Text = chiffre2g
                    End If
                    oper2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Multiplication picks a random operand order, as in attempt 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oper2.chiffre1.Text = chiffre2g
                        oper2.chiffre2.Text = chiffre1d
                    Else
                        oper2.chiffre1.Text = chiffre1d
                        oper2.chiffre2.Text = chiffre2g
                    End If
                    oper2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        oper2.chiffre1.Text = chiffre2g
                        oper2.chiffre2.Text = chiffre1d
                    Else
                        oper2.chiffre1.Text = chiffre1d
                        oper2.chiffre2.Text = chiffre2g
                    End If
                    oper2.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        oper2.chiffre3.Text = chiffre3d
                        oper2.chiffre4.Text = chiffre1g
                        oper2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oper2.chiffre3.Text = chiffre3d
                            oper2.chiffre4.Text = chiffre1g
                        Else
                            oper2.chiffre3.Text = chiffre1g
                            oper2.chiffre4.Text = chiffre3d
                        End If
                        oper2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oper2.chiffre3.Text = chiffre3d
                            oper2.chiffre4.Text = chiffre1g
                        Else
                            oper2.chiffre3.Text = chiffre1g
                            oper2.chiffre4.Text = chiffre3d
                        End If
                        oper2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oper2.chiffre3.Text = chiffre3d
                            oper2.chiffre4.Text = chiffre1g
                        Else
                            oper2.chiffre3.Text = chiffre1g
                            oper2.chiffre4.Text = chiffre3d
                        End If
                        oper2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 exists only when the upper neighbour was accepted.
                If trh2 = 1 Then
                    If operation = 1 Then
                        oper2.chiffre5.Text = chiffre4b
                        oper2.chiffre6.Text = chiffre1h
                        oper2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            oper2.chiffre5.Text = chiffre4b
                            oper2.chiffre6.Text = chiffre1h
                        Else
                            oper2.chiffre5.Text = chiffre1h
                            oper2.chiffre6.Text = chiffre4b
                        End If
                        oper2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oper2.chiffre5.Text = chiffre4b
                            oper2.chiffre6.Text = chiffre1h
                        Else
                            oper2.chiffre5.Text = chiffre1h
                            oper2.chiffre6.Text = chiffre4b
                        End If
                        oper2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            oper2.chiffre5.Text = chiffre4b
                            oper2.chiffre6.Text = chiffre1h
                        Else
                            oper2.chiffre5.Text = chiffre1h
                            oper2.chiffre6.Text = chiffre4b
                        End If
                        oper2.signe3.Text = ":"
                    End If
                End If

                ' Blank rows and the total follow the same rules as in attempt 1.
                If trd2 = 0 Then
                    oper2.chiffre3.Text = "/"
                    oper2.chiffre4.Text = "/"
                    oper2.resultat2.Text = "/"
                    oper2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    oper2.chiffre5.Text = "/"
                    oper2.chiffre6.Text = "/"
                    oper2.resultat3.Text = "/"
                    oper2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    oper2.total.Text = "/"
                    oper2.total.Enabled = False
                End If

                ' Multiplier prefixes go on the filled rows only.
                If chiffremultiple = 1 Then
                    oper2.m1.Text = nombrechiffre & " x"
                    oper2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        oper2.m3.Text = nombrechiffre & " x"
                        oper2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        oper2.m5.Text = nombrechiffre & " x"
                        oper2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side placement worked. The drop must be within 10 units
        ' of the spot 53 below a placed tile with the same Left, and that tile's b code must be 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then 'test triangle
                            If ctrl.Enabled = False And triangle40_4.Top() < socle1.Top - triangle1_1.Height() Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' triangle40_4.Top - ctrl.Top - 53 is the vertical error from the
                                ' target. Example: a placed tile at Top 100, Left 40 and a drop at
                                ' Top 160, Left 45 give 160 - 100 - 53 = 7 and 45 - 40 = 5, so the
                                ' tile snaps to Top 153, Left 40.
                                If triangle40_4.Top() - ctrl.Top() - 53 <= 10 And triangle40_4.Top() - ctrl.Top() - 53 >= -10 And triangle40_4.Left() - ctrl.Left() <= 10 And triangle40_4.Left() - ctrl.Left() >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_4.Top = ctrl.Top() + 53
                                        triangle40_4.Left() = ctrl.Left()
                                        triangle40_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong code on the anchor returns the tile; it was not
                                        ' disabled yet on this path.
                                        triangle40_4.Top = triangle40_1.Top()
                                        triangle40_4.Left() = triangle40_1.Left()
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed tile exactly 30 to the left at the same Top, with d code 3 or 4, supplies
            ' chiffre3d for row 2.
            If trg3 = 1 Then 'TRIANGLE DE DROITE
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle40_4.Left() - 30 = ctrl2.Left() And triangle40_4.Top() = ctrl2.Top() Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top()
                                            triangle40_4.Left() = triangle40_1.Left()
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

            ' This check looks exactly 30 to the right at the same Top and tests the g code, which
            ' must be 1 or 4. The number is stored in chiffre4g for row 3.
            If trg3 = 1 Then 'TRIANGLE DU HAUT
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle40_4.Left() + 30 = ctrl3.Left() And triangle40_4.Top() = ctrl3.Top() Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top()
                                            triangle40_4.Left() = triangle40_1.Left()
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

            ' Overlap test for attempt 3, with the same exclusion of triangle40_4's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_4.Top() = ctrl4.Top() And triangle40_4.Left() = ctrl4.Left() And ctrl4.Name <> "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top()
                                    triangle40_4.Left() = triangle40_1.Left()
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Formula for attempt 3. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then 'CREATION DE LA FORMULE
                Dim oper3 As calculseul = New calculseul
                oper3.Show()
                If operation = 1 Then
                    oper3.chiffre1.Text = chiffre2b
                    oper3.chiffre2.Text = chiffre1h
                    oper3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2b 5 and chiffre1h 8 give 8 - 5.
                    If chiffre2b > chiffre1h Then
                        oper3.chiffre1.Text = chiffre2b
                        oper3.chiffre2.Text = chiffre1h
                    Else
                        oper3.chiffre1.Text = chiffre1h
                        oper3.chiffre2.Text = chiffre2b
                    End If
                    oper3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oper3.chiffre1.Text = chiffre2b
                        oper3.chiffre2.Text = chiffre1h
                    Else
                        oper3.chiffre1.Text = chiffre1h
                        oper3.chiffre2.Text = chiffre2b
                    End If
                    oper3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        oper3.chiffre1.Text = chiffre2b
                        oper3.chiffre2.Text = chiffre1h
                    Else
                        oper3.chiffre1.Text = chiffre1h
                        oper3.chiffre2.Text = chiffre2b
                    End If
                    oper3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        oper3.chiffre3.Text = chiffre3d
                        oper3.chiffre4.Text = chiffre1g
                        oper3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oper3.chiffre3.Text = chiffre3d
                            oper3.chiffre4.Text = chiffre1g
                        Else
                            oper3.chiffre3.Text = chiffre1g
                            oper3.chiffre4.Text = chiffre3d
                        End If
                        oper3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oper3.chiffre3.Text = chiffre3d
                            oper3.chiffre4.Text = chiffre1g
                        Else
                            oper3.chiffre3.Text = chiffre1g
                            oper3.chiffre4.Text = chiffre3d
                        End If
                        oper3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oper3.chiffre3.Text = chiffre3d
                            oper3.chiffre4.Text = chiffre1g
                        Else
                            oper3.chiffre3.Text = chiffre1g
                            oper3.chiffre4.Text = chiffre3d
                        End If
                        oper3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here comes from the right-hand neighbour, so it pairs with chiffre1d
                ' rather than chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        oper3.chiffre5.Text = chiffre4g
                        oper3.chiffre6.Text = chiffre1d
                        oper3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            oper3.chiffre5.Text = chiffre4g
                            oper3.chiffre6.Text = chiffre1d
                        Else
                            oper3.chiffre5.Text = chiffre1d
                            oper3.chiffre6.Text = chiffre4g
                        End If
                        oper3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oper3.chiffre5.Text = chiffre4g
                            oper3.chiffre6.Text = chiffre1d
                        Else
                            oper3.chiffre5.Text = chiffre1d
                            oper3.chiffre6.Text = chiffre4g
                        End If
                        oper3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            oper3.chiffre5.Text = chiffre4g
                            oper3.chiffre6.Text = chiffre1d
                        Else
                            oper3.chiffre5.Text = chiffre1d
                            oper3.chiffre6.Text = chiffre4g
                        End If
                        oper3.signe3.Text = ":"
                    End If
                End If
                ' Blank rows and the total follow the same rules as the other attempts.
                If trd3 = 0 Then
                    oper3.chiffre3.Text = "/"
                    oper3.chiffre4.Text = "/"
                    oper3.resultat2.Text = "/"
                    oper3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    oper3.chiffre5.Text = "/"
                    oper3.chiffre6.Text = "/"
                    oper3.resultat3.Text = "/"
                    oper3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    oper3.total.Text = "/"
                    oper3.total.Enabled = False
                End If

                ' Multiplier prefixes go on the filled rows only.
                If chiffremultiple = 1 Then
                    oper3.m1.Text = nombrechiffre & " x"
                    oper3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        oper3.m3.Text = nombrechiffre & " x"
                        oper3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        oper3.m5.Text = nombrechiffre & " x"
                        oper3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'remise a la position 1
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Reaching this with every trg flag at 0 means no placed tile was close enough. The
            ' tile was never disabled in that case, so only its position is restored.
            triangle40_4.Top = triangle40_1.Top()
            triangle40_4.Left() = triangle40_1.Left()
        End If
        ' A kept placement increments compteurtriangle and shows it in compteur. Every rejection
        ' path has already left through Exit Sub, so only a drop that passed all checks gets here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
