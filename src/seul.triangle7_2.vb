' Handles the release of one triangle tile on the board. A right click swaps it for its twin
' triangle7_3. Any other release tries to snap it beside a tile already placed, but only if the
' colours of the touching edges match. Placement is tried in a fixed priority: right of a placed
' tile, then left of one, then below one. A successful snap checks the two remaining edges for
' more matching neighbours and opens a calculseul form with one arithmetic row per matching edge,
' built from the numbers on both touching sides. Placed tiles are recognised by Enabled = False.
' When nothing snaps and no check exits early, the tile goes back to triangle7_1's position; a
' snap that passes every check adds one to the on-screen counter.
Option Strict Off
Option Explicit On

Imports AxTransPicture
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Every rejection leaves through Exit Sub. That skips both the snap-back and the counter at
	''' the end, so the order of the checks decides what a refused drop looks like.
	''' </summary>
	Private Sub triangle7_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_2.MouseUpEvent
        ' One form variable per placement direction. The three branches exclude each other (branch
        ' two needs trg1 = 0, branch three needs trg1 = 0 and trg2 = 0), so at most one form is
        ' created per release.
        Dim inst_calculseul As calculseul
        Dim instg_calculseul As calculseul
        Dim instd_calculseul As calculseul


        '*************************** Bouton droit pour faire tourner le triangle

        If e.button = 2 Then
            ' The right button only swaps visibility with triangle7_3. No placement, form or
            ' counter logic runs for it.
            triangle7_2.Visible = False
            triangle7_3.Visible = True

            triangle7_3.BringToFront()
            ' Leaving here keeps the flag resets below from running, so a right click changes no
            ' placement state.
            Exit Sub

        End If
        ' Only the left button clears the drag flag. A middle click skips this but still falls
        ' through to the placement code below.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' The nine flags are not declared in this method, so their values outlive a call. They
        ' must be cleared on every release, or a stale 1 from an earlier drop would pick the wrong
        ' branch and fill the form with old pairs.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this tile's three sides: g meets a neighbour on its left, d a
        ' neighbour on its right, and h the tile 53 px above it. Each row of the exercise pairs
        ' one of these with the number on the neighbour edge it touches.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 3

        ' First placement attempt: find a placed tile this one can sit directly to the right of.
        ' The loops build every name from triangle1_1 to triangle61_5 with odd suffixes only and
        ' compare each against all of Panel1's controls, so one scan walks the panel 183 times.
        ' Because the suffix is odd, this tile (suffix 2) can never match itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled, that is already placed, tiles act as anchors. The dropped
                        ' tile must also be more than one tile height (triangle1_1.Height) above
                        ' socle1's top, so a drop near the base never snaps.
                        If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle12_3" gives the key "coul12_3d" for the anchor's d
                            ' side. couleur_triangle runs with this key and couleur is tested
                            ' right after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap zone is ±10 px on both axes around the slot 30 px right of
                            ' the anchor at the same Top. An anchor at Left 100, Top 200 accepts
                            ' Left 120 to 140 and Top 190 to 210.
                            If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left + 30) <= 10 And triangle7_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour 1 or 4 on the anchor's d side allows the snap. Any
                                ' other colour inside the zone refuses the drop at once.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffrage runs with the same key, and the anchor's d-side
                                    ' number is then taken from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The tile is moved onto the exact slot. The neighbour checks
                                    ' below compare positions with "=", so they depend on this
                                    ' alignment.
                                    triangle7_2.Top = ctrl.Top
                                    triangle7_2.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is what every scan
                                    ' in this handler looks for.
                                    triangle7_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    ' The tile stays where it was dropped. It is neither sent back
                                    ' to triangle7_1 nor counted.
                                    Exit Sub
                                End If


                            End If


                        End If


                    End If


                Next ctrl

            Next b
        Next a
        ' Right-neighbour check, done only after a snap. A placed tile exactly 30 px to the right
        ' at the same Top meets this tile's d side with its g side.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The key now names the neighbour's g side. Colour 3 or 4 is
                                ' accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality, not a tolerance, because this tile was just
                                ' aligned to its anchor.
                                If triangle7_2.Left + 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g holds the right neighbour's number for the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        ' A wrong colour on the right neighbour re-enables the
                                        ' tile, keeping its snapped position. The method then ends
                                        ' before any form or counter, so the drop does not count
                                        ' as a placement.
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If


                    Next ctrl2

                Next d
            Next c
        End If
        ' Upper-neighbour check. A placed tile exactly 53 px higher with the same Left meets this
        ' tile's h side with its b side; colour 2 or 4 is accepted. A tile at Top 253 looks for
        ' one at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Both tests must hold exactly. A tile 53 px up but shifted even 1
                                ' px sideways is ignored rather than rejected.
                                If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A mismatch above undoes the placement in the same way as
                                        ' a mismatch on the right.
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        triangle7_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If


                    Next ctrl3

                Next g
            Next f

        End If

        ' Overlap guard, run even when nothing snapped. A placed tile with an even suffix at
        ' exactly this position blocks the drop. The name test is needed because this tile is
        ' itself disabled after a snap and would otherwise collide with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then

                                ' The tile is re-enabled and the method leaves without a form,
                                ' snap-back or counter. The tile keeps the position it shares with
                                ' the other tile.
                                triangle7_2.Enabled = True
                                triangle7_2.Top = triangle7_2.Top
                                triangle7_2.Left = triangle7_2.Left
                                triangle7_2.Enabled = True


                                Exit Sub
                            End If

                        End If


                    End If


                Next ctrl4

            Next i
        Next h
        ' The exercise is built only for the right-of-anchor snap; this branch creates exactly one
        ' calculseul form.
        If trg1 = 1 Then
            inst_calculseul = New calculseul()


            inst_calculseul.Show()

            ' These two settings happen whenever a form is opened, in each of the three branches.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the anchor's d number with this tile's g number (2). Addition shows them
            ' in a fixed order.
            If operation = 1 Then
                inst_calculseul.chiffre1.Text = chiffre2d
                inst_calculseul.chiffre2.Text = chiffre1g
                inst_calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts whichever value compares greater first, so chiffre2d = 7 gives
                ' 7 - 2 and chiffre2d = 1 gives 2 - 1. Equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    inst_calculseul.chiffre1.Text = chiffre2d
                    inst_calculseul.chiffre2.Text = chiffre1g
                Else
                    inst_calculseul.chiffre1.Text = chiffre1g
                    inst_calculseul.chiffre2.Text = chiffre2d
                End If

                inst_calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with equal odds. For multiplication this picks the factor order at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then


                    inst_calculseul.chiffre1.Text = chiffre2d
                    inst_calculseul.chiffre2.Text = chiffre1g
                Else

                    inst_calculseul.chiffre1.Text = chiffre1g
                    inst_calculseul.chiffre2.Text = chiffre2d
                End If
                inst_calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction, so 5 and 2 give 5
                ' : 2.
                If chiffre2d > chiffre1g Then

                    inst_calculseul.chiffre1.Text = chiffre2d
                    inst_calculseul.chiffre2.Text = chiffre1g
                Else
                    inst_calculseul.chiffre1.Text = chiffre1g
                    inst_calculseul.chiffre2.Text = chiffre2d

                End If
                ' Division is shown with a colon.
                inst_calculseul.signe1.Text = ":"
            End If

            ' Row 2 exists only if the right neighbour matched. It pairs the neighbour's g number
            ' (chiffre3g) with this tile's d number (5), using the same ordering rule for each
            ' operation.
            If trd1 = 1 Then
                If operation = 1 Then

                    inst_calculseul.chiffre3.Text = chiffre3g
                    inst_calculseul.chiffre4.Text = chiffre1d
                    inst_calculseul.signe2.Text = "+"


                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        inst_calculseul.chiffre3.Text = chiffre3g
                        inst_calculseul.chiffre4.Text = chiffre1d
                    Else

                        inst_calculseul.chiffre3.Text = chiffre1d
                        inst_calculseul.chiffre4.Text = chiffre3g
                    End If

                    inst_calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' The reseed and coin flip are repeated, so each row's factor order is chosen
                    ' independently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst_calculseul.chiffre3.Text = chiffre3g
                        inst_calculseul.chiffre4.Text = chiffre1d
                    Else
                        inst_calculseul.chiffre3.Text = chiffre1d
                        inst_calculseul.chiffre4.Text = chiffre3g

                    End If
                    inst_calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        inst_calculseul.chiffre3.Text = chiffre3g
                        inst_calculseul.chiffre4.Text = chiffre1d
                    Else
                        inst_calculseul.chiffre3.Text = chiffre1d
                        inst_calculseul.chiffre4.Text = chiffre3g

                    End If
                    inst_calculseul.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this tile's h number
            ' (3).
            If trh1 = 1 Then
                If operation = 1 Then

                    inst_calculseul.chiffre5.Text = chiffre4b
                    inst_calculseul.chiffre6.Text = chiffre1h
                    inst_calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        inst_calculseul.chiffre5.Text = chiffre4b
                        inst_calculseul.chiffre6.Text = chiffre1h
                    Else

                        inst_calculseul.chiffre5.Text = chiffre1h
                        inst_calculseul.chiffre6.Text = chiffre4b
                    End If

                    inst_calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        inst_calculseul.chiffre5.Text = chiffre4b
                        inst_calculseul.chiffre6.Text = chiffre1h
                    Else
                        inst_calculseul.chiffre5.Text = chiffre1h
                        inst_calculseul.chiffre6.Text = chiffre4b


                    End If

                    inst_calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then

                        inst_calculseul.chiffre5.Text = chiffre4b
                        inst_calculseul.chiffre6.Text = chiffre1h
                    Else
                        inst_calculseul.chiffre5.Text = chiffre1h
                        inst_calculseul.chiffre6.Text = chiffre4b

                    End If

                    inst_calculseul.signe3.Text = ":"
                End If

            End If

            ' Rows without a matching neighbour show "/" and get a disabled answer box.
            If trd1 = 0 Then
                inst_calculseul.chiffre3.Text = "/"
                inst_calculseul.chiffre4.Text = "/"
                inst_calculseul.resultat2.Text = "/"
                inst_calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                inst_calculseul.chiffre5.Text = "/"
                inst_calculseul.chiffre6.Text = "/"
                inst_calculseul.resultat3.Text = "/"
                inst_calculseul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are unused.
            If trd1 = 0 And trh1 = 0 Then
                inst_calculseul.total.Text = "/"
                inst_calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand field of a used row gets the text
            ' nombrechiffre followed by " x". m1 and m2 are always filled; m3 to m6 only for rows
            ' that exist.
            If chiffremultiple = 1 Then
                inst_calculseul.m1.Text = nombrechiffre & " x"
                inst_calculseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    inst_calculseul.m3.Text = nombrechiffre & " x"
                    inst_calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    inst_calculseul.m5.Text = nombrechiffre & " x"
                    inst_calculseul.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If

        ' Second placement attempt, tried only when the right-of-anchor snap failed: this tile
        ' sits directly left of a placed tile.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's g side is checked here, since it faces this tile's
                                ' d side; colour 3 or 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The slot lies 30 px left of the anchor. An anchor at Left 100
                                ' accepts Left 60 to 80, with Top within ±10.
                                If triangle7_2.Top - ctrl.Top <= 10 And triangle7_2.Top - ctrl.Top >= -10 And triangle7_2.Left - (ctrl.Left - 30) <= 10 And triangle7_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle7_2.Top = ctrl.Top
                                        triangle7_2.Left = ctrl.Left - 30
                                        triangle7_2.Enabled = False
                                        trg2 = 1

                                        ' Only this branch sets gauche, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else

                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        ' As in the first branch, a wrong anchor colour stops
                                        ' everything and leaves the tile where it was dropped.
                                        Exit Sub
                                    End If

                                End If


                            End If


                        End If
                    Next ctrl

                Next b
            Next a

            ' Left-neighbour check: a placed tile exactly 30 px further left meets this tile's g
            ' side with its d side; colour 1 or 4 is accepted.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffre3d is also used by the third branch, but only
                                            ' one branch runs per release.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            ' The tile is re-enabled and the method exits before
                                            ' any form or counter, so the drop is not counted.
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If


                        Next ctrl2

                    Next d
                Next c

            End If
            ' The upper-neighbour check is identical to the first branch's and writes the same
            ' chiffre4b and colour rule.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle7_2.Top - 53 = ctrl3.Top And triangle7_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If


                        Next ctrl3

                    Next g
                Next f

            End If

            ' The same overlap guard as above, here run only inside this branch.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then

                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True


                                    Exit Sub
                                End If

                            End If


                        End If


                    Next ctrl4

                Next i
            Next h

            ' Form for the left placement. Row 1 pairs the anchor's g number (chiffre2g) with this
            ' tile's d number (5), row 2 the left neighbour's d number with g (2), and row 3 the
            ' upper neighbour's b number with h (3).
            If trg2 = 1 Then
                instg_calculseul = New calculseul()

                instg_calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    instg_calculseul.chiffre1.Text = chiffre2g
                    instg_calculseul.chiffre2.Text = chiffre1d
                    instg_calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' With chiffre2g = 3 and chiffre1d = 5, the Else branch shows 5 - 3.
                    If chiffre2g > chiffre1d Then
                        instg_calculseul.chiffre1.Text = chiffre2g
                        instg_calculseul.chiffre2.Text = chiffre1d
                    Else
                        instg_calculseul.chiffre1.Text = chiffre1d
                        instg_calculseul.chiffre2.Text = chiffre2g

                    End If


                    instg_calculseul.signe1.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        instg_calculseul.chiffre1.Text = chiffre2g
                        instg_calculseul.chiffre2.Text = chiffre1d
                    Else

                        instg_calculseul.chiffre1.Text = chiffre1d
                        instg_calculseul.chiffre2.Text = chiffre2g
                    End If
                    instg_calculseul.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        instg_calculseul.chiffre1.Text = chiffre2g
                        instg_calculseul.chiffre2.Text = chiffre1d
                    Else
                        instg_calculseul.chiffre1.Text = chiffre1d
                        instg_calculseul.chiffre2.Text = chiffre2g

                    End If
                    instg_calculseul.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then

                        instg_calculseul.chiffre3.Text = chiffre3d
                        instg_calculseul.chiffre4.Text = chiffre1g
                        instg_calculseul.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            instg_calculseul.chiffre3.Text = chiffre3d
                            instg_calculseul.chiffre4.Text = chiffre1g
                        Else

                            instg_calculseul.chiffre3.Text = chiffre1g
                            instg_calculseul.chiffre4.Text = chiffre3d
                        End If

                        instg_calculseul.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        ' Reseeding on each call lets the two factors of every multiplication row
                        ' swap independently.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instg_calculseul.chiffre3.Text = chiffre3d
                            instg_calculseul.chiffre4.Text = chiffre1g
                        Else
                            instg_calculseul.chiffre3.Text = chiffre1g
                            instg_calculseul.chiffre4.Text = chiffre3d


                        End If

                        instg_calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            instg_calculseul.chiffre3.Text = chiffre3d
                            instg_calculseul.chiffre4.Text = chiffre1g
                        Else
                            instg_calculseul.chiffre3.Text = chiffre1g
                            instg_calculseul.chiffre4.Text = chiffre3d

                        End If

                        instg_calculseul.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then

                        instg_calculseul.chiffre5.Text = chiffre4b
                        instg_calculseul.chiffre6.Text = chiffre1h
                        instg_calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            instg_calculseul.chiffre5.Text = chiffre4b
                            instg_calculseul.chiffre6.Text = chiffre1h
                        Else

                            instg_calculseul.chiffre5.Text = chiffre1h
                            instg_calculseul.chiffre6.Text = chiffre4b
                        End If

                        instg_calculseul.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instg_calculseul.chiffre5.Text = chiffre4b
                            instg_calculseul.chiffre6.Text = chiffre1h
                        Else
                            instg_calculseul.chiffre5.Text = chiffre1h
                            instg_calculseul.chiffre6.Text = chiffre4b


                        End If

                        instg_calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            instg_calculseul.chiffre5.Text = chiffre4b
                            instg_calculseul.chiffre6.Text = chiffre1h
                        Else
                            instg_calculseul.chiffre5.Text = chiffre1h
                            instg_calculseul.chiffre6.Text = chiffre4b

                        End If

                        instg_calculseul.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are greyed out exactly as in the first branch.
                If trd2 = 0 Then
                    instg_calculseul.chiffre3.Text = "/"
                    instg_calculseul.chiffre4.Text = "/"
                    instg_calculseul.resultat2.Text = "/"
                    instg_calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    instg_calculseul.chiffre5.Text = "/"
                    instg_calculseul.chiffre6.Text = "/"
                    instg_calculseul.resultat3.Text = "/"
                    instg_calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    instg_calculseul.total.Text = "/"
                    instg_calculseul.total.Enabled = False
                End If



                ' The m labels follow the same rule as in the first branch, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    instg_calculseul.m1.Text = nombrechiffre & " x"
                    instg_calculseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        instg_calculseul.m3.Text = nombrechiffre & " x"
                        instg_calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        instg_calculseul.m5.Text = nombrechiffre & " x"
                        instg_calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If
        ' Third attempt, tried only when neither side placement snapped: this tile sits directly
        ' below a placed tile, with the same Left and 53 px lower.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's b side faces this tile's h side; colour 2 or 4 is
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The zone is centred on the anchor's Top plus 53. An anchor at
                                ' Top 200, Left 100 accepts Top 243 to 263 and Left 90 to 110.
                                If triangle7_2.Top - ctrl.Top - 53 <= 10 And triangle7_2.Top - ctrl.Top - 53 >= -10 And triangle7_2.Left - ctrl.Left <= 10 And triangle7_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        ' Exact alignment below the anchor, which the "=" tests on
                                        ' the side neighbours need.
                                        triangle7_2.Top = ctrl.Top + 53
                                        triangle7_2.Left = ctrl.Left
                                        triangle7_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_2.Top = triangle7_2.Top
                                        triangle7_2.Left = triangle7_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If


                        End If
                    Next ctrl

                Next b
            Next a
            ' Left-neighbour check for the lower tile: d side, colour 1 or 4, stored in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle7_2.Left - 30 = ctrl2.Left And triangle7_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If


                        Next ctrl2

                    Next d
                Next c


            End If
            ' Here the third row comes from the right neighbour, because the h side already faces
            ' the anchor. Its g side must be colour 3 or 4, and its number goes to chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle7_2.Left + 30 = ctrl3.Left And triangle7_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' A mismatch on the right re-enables the tile and ends
                                            ' the call uncounted.
                                            triangle7_2.Top = triangle7_2.Top
                                            triangle7_2.Left = triangle7_2.Left
                                            triangle7_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If


                        Next ctrl3

                    Next g
                Next f


            End If


            ' Overlap guard for the below placement, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle7_2.Top = ctrl4.Top And triangle7_2.Left = ctrl4.Left And ctrl4.Name <> "triangle7_2" Then

                                    triangle7_2.Enabled = True
                                    triangle7_2.Top = triangle7_2.Top
                                    triangle7_2.Left = triangle7_2.Left
                                    triangle7_2.Enabled = True


                                    Exit Sub
                                End If

                            End If


                        End If


                    Next ctrl4

                Next i
            Next h
            ' Row 1 pairs the anchor's b number (chiffre2b) with h (3). Row 2 pairs the left
            ' neighbour's d number with g (2), and row 3 the right neighbour's g number with d
            ' (5).
            If trg3 = 1 Then
                instd_calculseul = New calculseul()

                instd_calculseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    instd_calculseul.chiffre1.Text = chiffre2b
                    instd_calculseul.chiffre2.Text = chiffre1h
                    instd_calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2b = 1 and chiffre1h = 3, the Else branch shows 3 - 1.
                    If chiffre2b > chiffre1h Then
                        instd_calculseul.chiffre1.Text = chiffre2b
                        instd_calculseul.chiffre2.Text = chiffre1h
                    Else
                        instd_calculseul.chiffre1.Text = chiffre1h
                        instd_calculseul.chiffre2.Text = chiffre2b
                    End If

                    instd_calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then


                        instd_calculseul.chiffre1.Text = chiffre2b
                        instd_calculseul.chiffre2.Text = chiffre1h
                    Else
                        instd_calculseul.chiffre1.Text = chiffre1h
                        instd_calculseul.chiffre2.Text = chiffre2b
                    End If
                    instd_calculseul.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        instd_calculseul.chiffre1.Text = chiffre2b
                        instd_calculseul.chiffre2.Text = chiffre1h
                    Else
                        instd_calculseul.chiffre1.Text = chiffre1h
                        instd_calculseul.chiffre2.Text = chiffre2b

                    End If
                    instd_calculseul.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then

                        instd_calculseul.chiffre3.Text = chiffre3d
                        instd_calculseul.chiffre4.Text = chiffre1g
                        instd_calculseul.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            instd_calculseul.chiffre3.Text = chiffre3d
                            instd_calculseul.chiffre4.Text = chiffre1g
                        Else

                            instd_calculseul.chiffre3.Text = chiffre1g
                            instd_calculseul.chiffre4.Text = chiffre3d
                        End If

                        instd_calculseul.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instd_calculseul.chiffre3.Text = chiffre3d
                            instd_calculseul.chiffre4.Text = chiffre1g
                        Else
                            instd_calculseul.chiffre3.Text = chiffre1g
                            instd_calculseul.chiffre4.Text = chiffre3d
                        End If

                        instd_calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            instd_calculseul.chiffre3.Text = chiffre3d
                            instd_calculseul.chiffre4.Text = chiffre1g
                        Else
                            instd_calculseul.chiffre3.Text = chiffre1g
                            instd_calculseul.chiffre4.Text = chiffre3d

                        End If

                        instd_calculseul.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        instd_calculseul.chiffre5.Text = chiffre4g
                        instd_calculseul.chiffre6.Text = chiffre1d
                        instd_calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            instd_calculseul.chiffre5.Text = chiffre4g
                            instd_calculseul.chiffre6.Text = chiffre1d
                        Else

                            instd_calculseul.chiffre5.Text = chiffre1d
                            instd_calculseul.chiffre6.Text = chiffre4g
                        End If

                        instd_calculseul.signe3.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instd_calculseul.chiffre5.Text = chiffre4g
                            instd_calculseul.chiffre6.Text = chiffre1d
                        Else
                            instd_calculseul.chiffre5.Text = chiffre1d
                            instd_calculseul.chiffre6.Text = chiffre4g


                        End If

                        instd_calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            instd_calculseul.chiffre5.Text = chiffre4g
                            instd_calculseul.chiffre6.Text = chiffre1d
                        Else
                            instd_calculseul.chiffre5.Text = chiffre1d
                            instd_calculseul.chiffre6.Text = chiffre4g

                        End If

                        instd_calculseul.signe3.Text = ":"
                    End If

                End If


                ' Rows with no neighbour are again shown as "/" with disabled answers.
                If trd3 = 0 Then
                    instd_calculseul.chiffre3.Text = "/"
                    instd_calculseul.chiffre4.Text = "/"
                    instd_calculseul.resultat2.Text = "/"
                    instd_calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    instd_calculseul.chiffre5.Text = "/"
                    instd_calculseul.chiffre6.Text = "/"
                    instd_calculseul.resultat3.Text = "/"
                    instd_calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    instd_calculseul.total.Text = "/"
                    instd_calculseul.total.Enabled = False
                End If


                ' The m labels follow trd3 and trh3 for this branch.
                If chiffremultiple = 1 Then
                    instd_calculseul.m1.Text = nombrechiffre & " x"
                    instd_calculseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        instd_calculseul.m3.Text = nombrechiffre & " x"
                        instd_calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        instd_calculseul.m5.Text = nombrechiffre & " x"
                        instd_calculseul.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If
        ' No branch snapped and no check exited, so the tile is put back on triangle7_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_2.Top = triangle7_1.Top
            triangle7_2.Left = triangle7_1.Left


        End If

        ' Reached only when a snap passed every neighbour and overlap check. The count is not
        ' declared in this method, so it keeps growing across releases and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
	End Sub
End Class
