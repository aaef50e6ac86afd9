' Handles the release of the triangle6_4 tile on Panel1. It tries to snap the tile beside an
' already placed, disabled triangle piece, checks the code on each touching edge, and opens a
' calculseul window with one operation row per touching edge. Three placements are tried in order,
' each only if the one before did not snap: to the right of a piece, to its left, then below it.
' Each placement sets its own trg, trd and trh flags. The scans set couleur1 before each call to
' couleur_triangle and read couleur after it, and set chiffre before each call to chiffrage and
' read chiffred, chiffreg or chiffreb after it, so every call must follow its setter. A refused
' edge or an overlap sends the tile back to triangle6_1's position and ends the handler, with no
' window and no counter change.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' e.button is compared only with 1 and 2; any other value skips both branches below and still
    ''' runs the whole placement logic.
    ''' </summary>
    Private Sub triangle6_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_4.MouseUpEvent
        ' A right click swaps this tile for triangle6_5. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then 'clic droit
            triangle6_4.Visible = False
            triangle6_5.Visible = True
            triangle6_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1, but the placement code that follows runs for
        ' every button except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record, for each of the three placement attempts, whether the attempt
        ' snapped (trg) and which other edges found a neighbor (trd, trh). They are reset on every
        ' release so that an earlier drop cannot make this one look placed or fill rows in the
        ' window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge codes of this tile. Each is paired in a calculseul row with the code read
        ' from the neighbor edge that touches it, for example chiffre1g with chiffre2d when the
        ' tile sits to the right of a piece.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 5

        ' First attempt: the tile may join a placed piece as its neighbor 30 px to the right on
        ' the same row. Only the odd suffixes 1, 3 and 5 are scanned, for name numbers 1 to 61,
        ' and each built name is found by walking all of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2 'lacher la piece gauche

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Within these scans, a disabled control counts as a placed piece. The Top
                        ' test restricts this attempt to drops above the base. With socle1.Top at
                        ' 500 and triangle1_1.Height at 50, a Top of 449 qualifies and 450 does
                        ' not.
                        If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' "triangle12_3" it yields "12_3", so couleur1 becomes "coul12_3d".
                            ' The length 12 covers the rest of any such name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate before the
                            ' distance test, and couleur is read only inside the same candidate's
                            ' iteration.
                            Call couleur_triangle()
                            ' Snap tolerance is 10 px on each axis around the spot 30 px right of
                            ' the candidate. Example: a candidate at Top 200, Left 110 gives the
                            ' spot (200, 140). A drop at Top 207, Left 143 differs by 7 and 3 and
                            ' snaps; a drop at Left 151 differs by 11 and does not.
                            If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left + 30) <= 10 And triangle6_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 3 or 4 accepts a neighbor on this side. Any other
                                ' value at a matching spot refuses the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' After this call the result for a name ending in d is taken
                                    ' from chiffred, so the assignment below must come after the
                                    ' call.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the spot, because the later
                                    ' edge scans test exact equality, not a tolerance. The scan
                                    ' does not stop after a match, so any later candidate is
                                    ' measured against the snapped position.
                                    triangle6_4.Top = ctrl.Top
                                    triangle6_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed in the same sense these
                                    ' scans test. trg1 = 1 lets the two edge scans and the first
                                    ' calculseul window run.
                                    triangle6_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Refusal returns the tile to triangle6_1's position and
                                    ' leaves the whole handler, not only the loop, so no window
                                    ' opens and the counter is untouched.
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    Exit Sub 'exit du premier for
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Other edges are checked only once the tile has snapped. A neighbor counts only if it
        ' lies exactly 30 px to the right with exactly the same Top.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2 'lacher la piece droit

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbor is read through its g code, the edge facing this
                                ' tile's chiffre1d. couleur 2 or 4 accepts it, and any other value
                                ' refuses the whole drop.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle6_4.Left + 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        ' This refusal also re-enables the tile, because it was
                                        ' disabled when it snapped.
                                        triangle6_4.Enabled = True
                                        Exit Sub 'exit du premier for
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Top-edge scan: a piece exactly 53 px higher at the same Left touches this tile. Its b
        ' code is stored in chiffre4b and later paired with chiffre1h. Only couleur 1 or 4 accepts
        ' it.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2 'lacher la piece en haut du calcul


                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same refusal as the other edge scans: the tile goes back
                                        ' to triangle6_1's position, is re-enabled, and the
                                        ' handler ends.
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub 'exit du premier for
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If

        ' Overlap check over the even suffixes 2, 4 and 6. If another disabled tile sits at
        ' exactly the same Top and Left, the drop is undone. The name test excludes triangle6_4
        ' itself, which also has an even suffix. This check runs even when the tile did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2 'reactivation de la piece 6_4


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                triangle6_4.Enabled = True
                                triangle6_4.Top = triangle6_1.Top
                                triangle6_4.Left = triangle6_1.Left
                                triangle6_4.Enabled = True
                                Exit Sub 'exit du premier for
                            End If
                        End If
                    End If
                Next

            Next
        Next
        'si on a des morceaux a droite uniquement
        If trg1 = 1 Then

            ' Each successful drop opens a new calculseul window. The window is shown first and
            ' then filled: row 1 for the snapped edge, row 2 for the trd1 edge, row 3 for the trh1
            ' edge.
            Dim calculseul1 As calculseul

            calculseul1 = New calculseul

            calculseul1.Show()

            ' operation selects the sign shared by every row: 1 is +, 2 is -, 3 is x, 4 is :. Any
            ' other value leaves this row's fields unset here.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For - and : the larger value is written first. Example: with chiffre2d at 3 and
                ' chiffre1g at 8, chiffre1 shows 8 and chiffre2 shows 3, giving 8 - 3. Equal
                ' values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' For x the order does not change the product, so it is chosen at random. Rnd
                ' returns a value in [0, 1), so Rnd() * 2 + 1 lies in [1, 3) and Int gives 1 or 2
                ' with about even chance. Randomize reseeds from the system timer first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)

                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbor's chiffre3g with this tile's chiffre1d and uses the
            ' same order rules as row 1.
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
                    mul = Int(Rnd() * 2 + 1)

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

            ' Row 3 pairs the upper neighbor's chiffre4b with chiffre1h, again larger first for -
            ' and :.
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
                    mul = Int(Rnd() * 2 + 1)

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

            ' A row with no neighbor has "/" in its operands and answer, and its answer field is
            ' disabled so it cannot be filled.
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

            ' total is disabled only when both extra rows are empty, so a single operation has no
            ' separate total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of every filled row get the prefix
            ' nombrechiffre & " x". If nombrechiffre were 3, each shows "3 x". Rows marked "/" get
            ' no prefix.
            If chiffremultiple = 1 Then

                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second attempt, reached only when the first did not snap: the tile may sit 30 px left of
        ' a placed piece, where that piece's g code meets this tile's chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2 'lacher la piece gauche

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same 10 px tolerance, now around the spot 30 px left of the
                                ' candidate. A candidate at Left 110 targets Left 80, so drops
                                ' from Left 70 to 90 on a Top within 10 px snap.
                                If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left - 30) <= 10 And triangle6_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' couleur 2 or 4 accepts this g edge. Its code goes to
                                    ' chiffre2g for row 1, and the snap and disable follow as in
                                    ' the first attempt.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_4.Top = ctrl.Top
                                        triangle6_4.Left = ctrl.Left - 30
                                        triangle6_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub 'exit du premier for
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Here the side scan looks to the tile's left: a piece at exactly Left - 30 with the
            ' same Top, read through its d code.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2 'lacher la piece droit

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then

                                        ' couleur 3 or 4 accepts it. chiffre3d is later paired
                                        ' with chiffre1g in row 2; any other value refuses and
                                        ' re-enables the tile.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub 'exit du premier for
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The top-edge scan matches the first attempt's: a piece exactly 53 px higher at the
            ' same Left, b code into chiffre4b, flag trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2 'lacher la piece en haut du calcul

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub 'exit du premier for
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' The same overlap check, now run after a possible left placement, undoes the drop if
            ' another disabled tile shares its exact position.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'reactivation de la piece 6_4

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True
                                    Exit Sub 'exit du premier for
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The window layout matches calculseul1. Row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calculseul2 As calculseul

                calculseul2 = New calculseul

                calculseul2.Show()

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first: if chiffre2g were 2 and chiffre1d 8, row 1 reads 8 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If

                    calculseul2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random operand order for x, as in the first window: mul is 1 or 2.
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)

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
                        mul = Int(Rnd() * 2 + 1)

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
                        mul = Int(Rnd() * 2 + 1)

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

                ' Rows without a neighbor are marked "/" and their answer fields disabled, as in
                ' the first window.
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

                ' The multiplier prefix is applied the same way: row 1 always, rows 2 and 3 only
                ' when their neighbor was found.
                If chiffremultiple = 1 Then

                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Third attempt, only when both side attempts failed: the tile may sit directly below a
        ' placed piece, 53 px lower at the same Left, touching that piece's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2 'lacher la piece gauche

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Tolerance test around the spot 53 px below the candidate. With
                                ' the candidate at Top 200 and Left 110, the target is (253, 110).
                                ' A drop at Top 260, Left 105 differs by 7 and -5 and snaps.
                                If triangle6_4.Top - ctrl.Top - 53 <= 10 And triangle6_4.Top - ctrl.Top - 53 >= -10 And triangle6_4.Left - ctrl.Left <= 10 And triangle6_4.Left - ctrl.Left >= -10 Then

                                    ' couleur 1 or 4 accepts the b edge. chiffre2b then feeds row
                                    ' 1 together with chiffre1h, and the tile snaps to exactly 53
                                    ' px below the candidate.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_4.Top = ctrl.Top + 53
                                        triangle6_4.Left = ctrl.Left
                                        triangle6_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub 'exit du premier for
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Side scans use the snapped position. A piece at exactly Left - 30 with the same Top
            ' is read through its d code into chiffre3d, accepted on couleur 3 or 4.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2 'lacher la piece droit

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub 'exit du premier for
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' A piece at exactly Left + 30 with the same Top is read through its g code, accepted
            ' on couleur 2 or 4, and its code is stored in chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2 'lacher la piece en haut du calcul

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle6_4.Left + 30 = ctrl3.Left And triangle6_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub 'exit du premier for
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next

            End If

            ' Overlap check for the placement below a piece: an exact position match with another
            ' disabled even-suffix tile undoes the drop.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'reactivation de la piece 6_4

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True
                                    Exit Sub 'exit du premier for
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' In this window, row 1 pairs chiffre2b with chiffre1h and row 2 pairs chiffre3d with
            ' chiffre1g. Sign and operand order follow the same operation rules as the other
            ' windows.
            If trg3 = 1 Then

                Dim calculseul3 As calculseul

                calculseul3 = New calculseul


                calculseul3.Show()

                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first for -: if chiffre2b were 9 and chiffre1h 5, row 1 reads 9 - 5.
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
                    mul = Int(Rnd() * 2 + 1)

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
                        mul = Int(Rnd() * 2 + 1)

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

                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If

                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(Rnd() * 2 + 1)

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

                ' Rows without a neighbor are marked "/" and disabled, and total is disabled when
                ' both extra rows are empty.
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

                ' When chiffremultiple is 1, the nombrechiffre prefix is added to row 1 and to
                ' each filled extra row.
                If chiffremultiple = 1 Then

                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Nothing snapped and nothing was refused, since refusals exit early, so the tile goes
        ' back to triangle6_1's position. It stays enabled because no snap branch ran.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_4.Top = triangle6_1.Top
            triangle6_4.Left = triangle6_1.Left
        End If

        ' Each drop that snapped in any attempt adds one to compteurtriangle and shows the new
        ' count in compteur. A drop undone by a refusal or an overlap exits before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


    End Sub

End Class
