' Handles the release of the triangle57_4 piece on Panel1. A right release swaps it for
' triangle57_5. Any other release tries to snap it beside a placed (disabled) piece, then opens a
' calculseul form built from the numbers on the touching edges. Three placement attempts run in a
' fixed order: to the right of a placed piece, to its left, then below it. Each later attempt runs
' only when no earlier one set trg1 or trg2. Each attempt snaps with a tolerance, then looks for
' exact neighbours on two more sides, then rejects overlaps with even-numbered placed pieces.
' Color and number lookups pass through couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb
' around calls to couleur_triangle and chiffrage. A color mismatch or an overlap sends the piece
' back to triangle57_1's position and leaves the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle57_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_4.MouseUpEvent

        ' Right button swaps the visible piece for triangle57_5. The snap search below does not run
        ' after a right release.
        If (e.button = 2) Then
            triangle57_4.Visible = False
            triangle57_5.Visible = True
            ' BringToFront puts triangle57_5 at the top of the panel's z-order, so it draws over
            ' the pieces around it.
            triangle57_5.BringToFront()
            Exit Sub
        End If

        'relache le triangle
        If (e.button = 1) Then
            ' _mouseDown is cleared only for button 1. A release with any button other than 2
            ' still runs the whole snap search below.
            _mouseDown = False

        End If

        ' Move the triangle to its new location.
        trg1 = 0
        ' For attempt n, trgn marks the snap itself, and trdn and trhn mark the extra neighbours
        ' found after it. All nine start at 0, so every test below reflects only this release.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: 6 on its g side, 1 on its d side and 3 on its h
        ' side. Each one is later paired with the number on the touching edge of a neighbour to
        ' form one row of the exercise.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 3


        'déplacement vers la droite
        For a = 1 To 61

            ' b runs 1, 3, 5 only, so this scan looks only at odd-numbered pieces such as
            ' triangle12_3. The overlap check further down covers the even-numbered ones.
            For b = 1 To 5 Step 2

                ' The name is rebuilt for every a,b pair (61 × 3 names), and the whole Panel1
                ' control list is walked for each one.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Only placed pieces (Enabled False) can anchor a snap, and only while
                        ' triangle57_4 is higher than one triangle1_1 height above socle1. For
                        ' example, with socle1.Top 500 and Height 50, the piece's Top must be
                        ' under 450.
                        If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index suffix, so triangle12_3 gives coul12_3d. couleur1 must be
                            ' set before couleur_triangle runs, because couleur is read right
                            ' after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is the snap test, with a 10 px tolerance on each axis: the
                            ' piece must sit about 30 px right of ctrl at the same height.
                            ' Example: ctrl is at Left 200, Top 100 and the piece is released at
                            ' Left 236, Top 95. The differences are 6 and -5, both within ±10, so
                            ' the piece snaps to Left 230, Top 100.
                            If ((triangle57_4.Top - ctrl.Top) <= 10 And (triangle57_4.Top - ctrl.Top) >= -10) And ((triangle57_4.Left - (ctrl.Left + 30)) <= 10 And (triangle57_4.Left - (ctrl.Left + 30)) >= -10) Then

                                ' Only couleur 3 or 4 lets a piece attach on this side. Any other
                                ' value cancels the move at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the edge to look up. chiffred is copied into
                                    ' chiffre2d immediately, because the next chiffrage call
                                    ' overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle57_4.Top = ctrl.Top
                                    triangle57_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle57_4 as placed. This is also why the
                                    ' overlap scan below has to skip its own name.
                                    triangle57_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a color mismatch the piece goes back to triangle57_1's
                                    ' position and the handler leaves before any form or counter
                                    ' update. Enabled is not changed on this path.
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    Exit Sub

                                End If


                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' The neighbour searches use exact equality, not a tolerance, because triangle57_4 now
        ' sits exactly on coordinates derived from its anchor.
        If trg1 = 1 Then
            'déplacement vers la droite

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    ' This is the same odd-numbered name scan as above, now reading each placed
                    ' piece's g edge.
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' couleur_triangle runs for every placed control before the
                                ' position test. That way couleur always belongs to the control
                                ' being compared.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' A placed piece exactly 30 px to the right at the same Top
                                ' touches this piece's d side.
                                If triangle57_4.Left + 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then

                                    ' Any couleur from 1 to 4 is accepted here. Anything else
                                    ' undoes the snap, re-enables the piece and leaves.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the form and is read only when
                                        ' trd1 is 1.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left

                                        triangle57_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    ' A third scan over the same names looks for a piece directly above this one.
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' A placed piece exactly 53 px higher with the same Left touches
                                ' this piece's h side. Its b edge must be couleur 2 or 4.
                                If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3 and is read only when trh1 is set
                                        ' in this same call.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left

                                        triangle57_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs even when trg1 is 0. In that case it compares against the raw
        ' release position rather than a snapped one.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                ' i runs 2, 4, 6, so only even-numbered pieces are checked here. The snap scans
                ' above never use these pieces as anchors.
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A placed piece at exactly this position means the spot is taken, so
                            ' the piece is sent back and re-enabled. triangle57_4 itself is in
                            ' this scan (57, 4) and is disabled after a snap, so without the name
                            ' test it would always collide with itself.
                            If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then

                                triangle57_4.Enabled = True
                                triangle57_4.Top = triangle57_1.Top
                                triangle57_4.Left = triangle57_1.Left
                                triangle57_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a first-attempt snap opens this form. Row 1 is always filled; rows 2 and 3 are
        ' filled only if trd1 or trh1 was set.
        If trg1 = 1 Then

            'affichage calcul
            Dim calcul1 As New calculseul
            ' A new calculseul is created and shown on every successful snap, and its labels are
            ' filled after Show.
            calcul1.Show()
            Timer2.Enabled = True
            ' Timer2 is started and valide set to "1" before any label is filled, whichever
            ' operation is active.
            valide.Text = "1"

            ' operation selects the sign (1 +, 2 -, 3 x, 4 :). Row 1 pairs the anchor's d number
            ' (chiffre2d) with this piece's g number, 6.
            If operation = 1 Then
                calcul1.chiffre1.Text = CStr(chiffre2d)
                calcul1.chiffre2.Text = CStr(chiffre1g)
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For - and : the larger number goes into chiffre1. For example, chiffre2d 4 and
                ' chiffre1g 6 show 6 - 4. On a tie the Else branch runs, which shows the same two
                ' values.
                If chiffre2d > chiffre1g Then


                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' After Randomize reseeds from the timer, Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with even odds. This picks the order of the two factors.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If

                calcul1.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction: 4 against 6 shows 6
                ' : 4.
                If chiffre2d > chiffre1g Then


                    calcul1.chiffre1.Text = CStr(chiffre2d)
                    calcul1.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul1.chiffre1.Text = CStr(chiffre1g)
                    calcul1.chiffre2.Text = CStr(chiffre2d)
                End If

                calcul1.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's g number (chiffre3g) with this piece's d number,
            ' 1. The sign and ordering rules match row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = CStr(chiffre3g)
                    calcul1.chiffre4.Text = CStr(chiffre1d)
                    calcul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If

                    calcul1.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so two rows of one form can be ordered
                    ' differently.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If

                    calcul1.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = CStr(chiffre3g)
                        calcul1.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre3.Text = CStr(chiffre1d)
                        calcul1.chiffre4.Text = CStr(chiffre3g)
                    End If

                    calcul1.signe2.Text = ":"

                End If

            End If


            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this piece's h number,
            ' 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = CStr(chiffre4b)
                    calcul1.chiffre6.Text = CStr(chiffre1h)
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)

                    End If

                    calcul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)
                    End If

                    calcul1.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre5.Text = CStr(chiffre1h)
                        calcul1.chiffre6.Text = CStr(chiffre4b)

                    End If

                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour fills its row with "/" and disables that row's result box, so
            ' nothing can be typed there.
            If trd1 = 0 Then


                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then


                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False

            End If

            ' When neither extra row exists, the total box is blanked and disabled too, leaving
            ' row 1 alone.
            If trd1 = 0 And trh1 = 0 Then


                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, the m labels of every filled row read nombrechiffre
            ' followed by " x" (for example "3 x"). Labels of blanked rows are left untouched.
            If chiffremultiple = 1 Then

                calcul1.m1.Text = CStr(nombrechiffre) & " x"
                calcul1.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = CStr(nombrechiffre) & " x"
                    calcul1.m4.Text = CStr(nombrechiffre) & " x"

                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = CStr(nombrechiffre) & " x"
                    calcul1.m6.Text = CStr(nombrechiffre) & " x"

                End If
            End If

            'cette bloc de code à la fin de la premiere sequence de recherche
        End If
        ' ON CONTINUE PAQUE pas bon déplacement vers la droite

        If trg1 = 0 Then


            '2eme déplacement

            For a = 1 To 61

                ' This is the second attempt, reached only when the first found no anchor within
                ' tolerance. It tries to place triangle57_4 to the left of a placed odd-numbered
                ' piece.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's g edge is looked up here, because triangle57_4
                                ' would touch that edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' This is the mirrored tolerance test, with the target 30 px left
                                ' of ctrl. Example: ctrl is at Left 200, Top 100 and the piece is
                                ' released at Left 165, Top 108. The differences are -5 and 8, so
                                ' the piece snaps to Left 170, Top 100.
                                If ((triangle57_4.Top - ctrl.Top) <= 10 And (triangle57_4.Top - ctrl.Top) >= -10) And ((triangle57_4.Left - (ctrl.Left - 30)) <= 10 And (triangle57_4.Left - (ctrl.Left - 30)) >= -10) Then

                                    ' Any couleur from 1 to 4 is accepted here. The first attempt
                                    ' accepted only 3 or 4 on the d side.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle57_4.Top = ctrl.Top
                                        triangle57_4.Left = ctrl.Left - 30
                                        triangle57_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. No other branch of this
                                        ' handler assigns it.
                                        gauche = 1

                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left

                                        Exit Sub

                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A placed piece exactly 30 px to the left at the same Top
                                    ' touches this piece's g side. Its d edge must be couleur 3 or
                                    ' 4.
                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left

                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The above-neighbour test is identical to the first
                                    ' attempt's: 53 px higher, same Left, b edge 2 or 4.
                                    If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt. Because
                                            ' that attempt skipped its neighbour scans when trg1
                                            ' was 0, a value read below with trh2 set comes from
                                            ' here.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left

                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-numbered overlap check, reached whenever trg1 is 0, whether or
            ' not trg2 was set.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then

                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the anchor's g number (chiffre2g) with this piece's d number, 1,
            ' since the anchor sits to the right.
            If trg2 = 1 Then ' affichage calcul

                Dim calcul1 As New calculseul
                calcul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul1.chiffre1.Text = CStr(chiffre2g)
                    calcul1.chiffre2.Text = CStr(chiffre1d)
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger value goes first for subtraction, as in the first attempt. For
                    ' example, chiffre2g 5 and chiffre1d 1 show 5 - 1.
                    If chiffre2g > chiffre1d Then


                        calcul1.chiffre1.Text = CStr(chiffre2g)
                        calcul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1d)
                        calcul1.chiffre2.Text = CStr(chiffre2g)
                    End If

                    calcul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre1.Text = CStr(chiffre2g)
                        calcul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1d)
                        calcul1.chiffre2.Text = CStr(chiffre2g)
                    End If

                    calcul1.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then


                        calcul1.chiffre1.Text = CStr(chiffre2g)
                        calcul1.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1d)
                        calcul1.chiffre2.Text = CStr(chiffre2g)
                    End If

                    calcul1.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g
                ' number, 6.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre3.Text = CStr(chiffre3d)
                        calcul1.chiffre4.Text = CStr(chiffre1g)
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)

                        End If

                        calcul1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)
                        End If

                        calcul1.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)

                        End If

                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built from the upper neighbour exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = CStr(chiffre4b)
                        calcul1.chiffre6.Text = CStr(chiffre1h)
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = CStr(chiffre4b)
                            calcul1.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1h)
                            calcul1.chiffre6.Text = CStr(chiffre4b)

                        End If

                        calcul1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul1.chiffre5.Text = CStr(chiffre4b)
                            calcul1.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1h)
                            calcul1.chiffre6.Text = CStr(chiffre4b)

                        End If

                        calcul1.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = CStr(chiffre4b)
                            calcul1.chiffre6.Text = CStr(chiffre1h)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1h)
                            calcul1.chiffre6.Text = CStr(chiffre4b)

                        End If

                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and their result boxes disabled, using the trd2/trh2
                ' flags of this attempt.
                If trd2 = 0 Then


                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then


                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then


                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False

                End If
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = CStr(nombrechiffre) & " x"
                    calcul1.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = CStr(nombrechiffre) & " x"
                        calcul1.m4.Text = CStr(nombrechiffre) & " x"

                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = CStr(nombrechiffre) & " x"
                        calcul1.m6.Text = CStr(nombrechiffre) & " x"

                    End If

                End If

            End If
        End If


        'PARTIE 3

        ' ON CONTINUE PAQUE pas bon déplacement vers la droite
        If trg1 = 0 And trg2 = 0 Then


            '3eme déplacement

            For a = 1 To 61

                ' This is the third attempt, run only when neither side snap happened. The piece
                ' may sit directly under a placed odd-numbered piece.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The anchor's b edge is looked up because the anchor would be
                                ' above triangle57_4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below ctrl with the same Left, within ±10.
                                ' Example: ctrl is at Left 200, Top 100 and the piece is released
                                ' at Left 204, Top 160. That gives 160 - 100 - 53 = 7 and 4, so
                                ' the piece snaps to Left 200, Top 153.
                                If ((triangle57_4.Top - ctrl.Top - 53) <= 10 And (triangle57_4.Top - ctrl.Top - 53) >= -10) And ((triangle57_4.Left - ctrl.Left) <= 10 And (triangle57_4.Left - ctrl.Left) >= -10) Then

                                    ' Only couleur 2 or 4 is accepted from above, the same values
                                    ' the above-neighbour checks use.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle57_4.Top = ctrl.Top + 53
                                        triangle57_4.Left = ctrl.Left
                                        triangle57_4.Enabled = False
                                        ' Unlike the second attempt, this path leaves gauche
                                        ' untouched.
                                        trg3 = 1


                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left

                                        Exit Sub

                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour sits exactly 30 px away at the same Top.
                                    ' Its d edge must be couleur 3 or 4, and the result goes to
                                    ' chiffre3d and trd3.
                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left

                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour sits exactly 30 px away. Any g couleur
                                    ' from 1 to 4 is accepted, and the result goes to chiffre4g
                                    ' and trh3. In this attempt row 3 therefore holds a side
                                    ' neighbour, not one above.
                                    If triangle57_4.Left + 30 = ctrl3.Left And triangle57_4.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left

                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check repeats, reached only when both earlier attempts failed to snap.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then

                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 here pairs the anchor's b number (chiffre2b) with this piece's h number, 3.
            If trg3 = 1 Then 'affichage calcul

                Dim calcul1 As New calculseul
                calcul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul1.chiffre1.Text = CStr(chiffre2b)
                    calcul1.chiffre2.Text = CStr(chiffre1h)
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger-first rule holds again. For example, chiffre2b 2 and chiffre1h 3
                    ' show 3 - 2.
                    If chiffre2b > chiffre1h Then


                        calcul1.chiffre1.Text = CStr(chiffre2b)
                        calcul1.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1h)
                        calcul1.chiffre2.Text = CStr(chiffre2b)
                    End If

                    calcul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul1.chiffre1.Text = CStr(chiffre2b)
                        calcul1.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1h)
                        calcul1.chiffre2.Text = CStr(chiffre2b)
                    End If

                    calcul1.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then


                        calcul1.chiffre1.Text = CStr(chiffre2b)
                        calcul1.chiffre2.Text = CStr(chiffre1h)
                    Else
                        calcul1.chiffre1.Text = CStr(chiffre1h)
                        calcul1.chiffre2.Text = CStr(chiffre2b)
                    End If

                    calcul1.signe1.Text = ":"

                End If

                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g
                ' number, 6.
                If trd3 = 1 Then


                    If operation = 1 Then
                        calcul1.chiffre3.Text = CStr(chiffre3d)
                        calcul1.chiffre4.Text = CStr(chiffre1g)
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)

                        End If

                        calcul1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)

                        End If

                        calcul1.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = CStr(chiffre3d)
                            calcul1.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul1.chiffre3.Text = CStr(chiffre1g)
                            calcul1.chiffre4.Text = CStr(chiffre3d)

                        End If

                        calcul1.signe2.Text = ":"

                    End If

                End If

                ' Row 3 pairs the right neighbour's g number (chiffre4g) with this piece's d
                ' number, 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre5.Text = CStr(chiffre4g)
                        calcul1.chiffre6.Text = CStr(chiffre1d)
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = CStr(chiffre4g)
                            calcul1.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1d)
                            calcul1.chiffre6.Text = CStr(chiffre4g)

                        End If

                        calcul1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul1.chiffre5.Text = CStr(chiffre4g)
                            calcul1.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1d)
                            calcul1.chiffre6.Text = CStr(chiffre4g)

                        End If

                        calcul1.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul1.chiffre5.Text = CStr(chiffre4g)
                            calcul1.chiffre6.Text = CStr(chiffre1d)
                        Else
                            calcul1.chiffre5.Text = CStr(chiffre1d)
                            calcul1.chiffre6.Text = CStr(chiffre4g)

                        End If

                        calcul1.signe3.Text = ":"
                    End If
                End If
                ' Blanking follows the same pattern as the other attempts, keyed on trd3 and trh3.
                If trd3 = 0 Then


                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False

                End If

                If trh3 = 0 Then


                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then


                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False

                End If

                ' The m labels follow the same rule: rows 1 and 2's operands in m1/m2, then m3 to
                ' m6 only for the rows that exist.
                If chiffremultiple = 1 Then

                    calcul1.m1.Text = CStr(nombrechiffre) & " x"
                    calcul1.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul1.m3.Text = CStr(nombrechiffre) & " x"
                        calcul1.m4.Text = CStr(nombrechiffre) & " x"

                    End If
                    If trh3 = 1 Then
                        calcul1.m5.Text = CStr(nombrechiffre) & " x"
                        calcul1.m6.Text = CStr(nombrechiffre) & " x"

                    End If

                End If

            End If
        End If

        ' No attempt snapped, so the piece returns to triangle57_1's position. Enabled needs no
        ' reset, because only a snap in this call disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_4.Top = triangle57_1.Top
            triangle57_4.Left = triangle57_1.Left

        End If


        ' compteurtriangle counts successful placements. Every path that left early through Exit
        ' Sub skips this, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub
End Class
