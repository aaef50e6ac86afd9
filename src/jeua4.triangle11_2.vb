' Handles the release of the draggable triangle triangle11_2, whose left, right and top side
' values chiffre1g, chiffre1d and chiffre1h are set to 5, 8 and 1. It tries three placements in a
' fixed order: to the right of a placed triangle, then to its left, then below it. A placement is
' accepted only when couleur, read after couleur_triangle, allows that side. After a placement it
' looks for placed neighbours on the piece's other two sides and refuses the drop if an
' even-indexed triangle already occupies the spot. It then opens a calculseul form with one to
' three operations built from the facing side values. The tr flags, the chiffre fields and the
' couleur/chiffre keys are class-level state that every release resets or overwrites.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Right release swaps in triangle11_3; any other release runs the placement search. A drop
    ''' ends snapped, with a calculseul form shown and compteur incremented. Otherwise it goes back
    ''' to triangle11_1's position, either through an early Exit Sub or through the fallback at the
    ''' end.
    ''' </summary>
    Private Sub triangle11_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_2.MouseUpEvent
        ' Code 2 is the right button in the ActiveX mouse event. The piece is swapped for
        ' triangle11_3 and nothing else runs, so the flags and the counter are left as they were.
        If e.button = 2 Then

            triangle11_2.Visible = False
            triangle11_3.Visible = True
            ' BringToFront draws triangle11_3 above any control that overlaps it in the same
            ' container.
            triangle11_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a middle release still runs the search below
        ' without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Every flag is reset before the search. trg1, trg2 and trg3 record which of the three
        ' first placements succeeded. The matching trd and trh flags record whether a second or
        ' third neighbour was found for that placement. Stale values would add rows to the form or
        ' skip the later blocks, which only run while trg1 and trg2 are zero.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Values on this piece's left (g), right (d) and top (h) sides. Each form row pairs one of
        ' them with the value on a neighbour's facing side; h faces a triangle 53 pixels above.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 1

        ' First placement: the piece lands to the right of a placed triangle. Only odd second
        ' indices 1, 3 and 5 are scanned, so triangle11_2, with an even index, is never tested
        ' against itself. Up to 61 × 3 = 183 names are built, and Panel1.Controls is walked in
        ' full for each one.
        For a = 1 To 61
            For b = 1 To 5 Step 2


                ' For a = 7 and b = 3 the name is triangle7_3.
                triangle = "triangle" & a & "_" & b


                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control is one already fixed on the board; a snapped piece is
                        ' disabled below. Each first pass ignores every candidate unless the
                        ' piece's Top is above socle1.Top minus one triangle height. A piece
                        ' released lower than that gets no placement and ends at triangle11_1's
                        ' position.
                        If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the index part, so triangle7_3 gives coul7_3d, the key for that
                            ' triangle's right side. couleur_triangle is called with it, and
                            ' couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' ±10 pixel window around the spot 30 pixels right of the candidate,
                            ' on the same Top. Example: a candidate at Left 100 and Top 40 with a
                            ' drop at Left 137 and Top 45 gives 137 − 130 = 7 and 5, so it snaps.
                            ' A drop at Left 142 gives 12 and misses.
                            If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left + 30) <= 10 And triangle11_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 are accepted for a right side. Code 4 also passes
                                ' the left (3) and bottom (1) checks below, so it fits any side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The result is taken from chiffred after chiffrage, so
                                    ' chiffre must be set to the key right before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset lets the later neighbour checks
                                    ' use plain equality instead of a tolerance. Disabling puts
                                    ' the piece in the placed state that the scans look for in
                                    ' other triangles.
                                    triangle11_2.Top = ctrl.Top
                                    triangle11_2.Left = ctrl.Left + 30
                                    triangle11_2.Enabled = False

                                    ' The scan keeps going after a match, and any later candidate
                                    ' is tested against the snapped position.
                                    trg1 = 1

                                Else
                                    ' A near miss on an incompatible side sends the piece home and
                                    ' ends the handler, so no form opens and the counter does not
                                    ' change.
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left

                                    Exit Sub

                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next


        'si le triangle est placé à gauche !!!!!!!!!!


        If trg1 = 1 Then
            ' Second side check for the first placement: a placed triangle exactly 30 pixels
            ' further right on the same Top. Its left side (g key) faces this piece's right side.
            For c = 1 To 61
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' Exact equality works here because the snap above put the piece
                                ' on the grid step.
                                If triangle11_2.Left + 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then

                                    ' Codes 3 and 4 are accepted for a left side. The value goes
                                    ' to chiffre3g, which is used for row 2 of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The piece was already disabled by the snap, so Enabled
                                        ' is restored along with the home position, and the piece
                                        ' can receive mouse input again.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next


                Next
            Next
        End If


        ' Third check: a placed triangle 53 pixels above at the same Left. Its bottom side (b key,
        ' codes 1 or 4) faces this piece's top side and fills chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2


                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                ' With the piece at Top 200 and Left 130, a placed triangle at Top
                                ' 147 and Left 130 matches.
                                If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else

                                        ' Same rollback as for the right-hand neighbour: the snap
                                        ' is undone and the handler exits before any form is
                                        ' built.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left
                                        triangle11_2.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next
        End If

        ' Occupancy check over even-indexed names, the group triangle11_2 belongs to. If a placed
        ' one sits at exactly this position, the drop is refused even though the passes above set
        ' flags. The Exit Sub keeps those flags from reaching the form code.
        For h = 1 To 61
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle11_2 from colliding with itself, since
                            ' it is in this group and is disabled after a snap.
                            If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                triangle11_2.Enabled = True
                                triangle11_2.Top = triangle11_1.Top
                                triangle11_2.Left = triangle11_1.Left
                                triangle11_2.Enabled = True
                                Exit Sub
                            End If


                        End If

                    End If

                Next

            Next
        Next

        ' A new calculseul instance is opened for each successful drop. Row 1 pairs the left
        ' neighbour's right value chiffre2d with chiffre1g (5); rows 2 and 3 are filled only when
        ' their flags were set.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()


            'calcul de la ligne 1 à jusqu'à 3 chiffres !!!!!!!!!!!


            If operation = 1 Then   'ADDITION

                'on met en place les chiffres dans le module calculs en s'assurant de mettre le triangle de gauche en 1er et de droite en 2ème

                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"


            ElseIf operation = 2 Then  'SOUSTRACTION

                ' Subtraction puts the larger value first, so the difference shown is not
                ' negative. With chiffre2d = 3 the test fails and the Else branch shows 5 − 3.
                ' Ties also take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If

                calc.signe1.Text = "-"

            ElseIf operation = 3 Then 'MULTIPLICATION

                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so 2 × Rnd + 1 lies in [1,
                ' 3) and Int gives 1 or 2 with equal odds, choosing which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"

            ElseIf operation = 4 Then  'DIVISION

                ' Division uses the same larger-first order: chiffre2d = 10 against 5 shows 10 :
                ' 5.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

            End If

            'calcul ligne 2

            If trd1 = 1 Then
                ' Row 2 pairs the right neighbour's left value chiffre3g with this piece's right
                ' value chiffre1d (8), under the same four operation rules.
                If operation = 1 Then   'ADDITION

                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then  'SOUSTRACTION

                    ' chiffre3g = 9 shows 9 − 8; chiffre3g = 4 takes the Else branch and shows 8 −
                    ' 4.
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then 'MULTIPLICATION

                    ' A fresh draw for each row, so each row's factor order is chosen on its own.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"

                ElseIf operation = 4 Then  'DIVISION

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If


            'calcul ligne 3

            If trh1 = 1 Then
                ' Row 3 pairs the upper neighbour's bottom value chiffre4b with chiffre1h (1).
                If operation = 1 Then   'ADDITION

                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then  'SOUSTRACTION

                    ' Since chiffre1h is 1, any chiffre4b above 1 goes first; when it equals 1
                    ' both orders read the same.
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then 'MULTIPLICATION

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"

                ElseIf operation = 4 Then  'DIVISION

                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"

                End If

            End If

            ' A missing row shows "/" in its operands and result, and its result box is disabled,
            ' leaving only the existing rows to answer.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If

            ' The same blanking applies to row 3 when no upper neighbour was found.
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If

            ' With only row 1 present there is nothing to total, so the total box is blanked the
            ' same way.
            If trd1 = 0 And trh1 = 0 Then

                calc.total.Text = "/"
                calc.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each shown operand gets a multiplier label; with
            ' nombrechiffre = 3 it reads "3 x". m1 and m2 belong to row 1 and are set whenever
            ' this block runs; m3 to m6 are set only for rows that were filled.
            If chiffremultiple = 1 Then

                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' Second placement, tried only when the first failed: the piece lands to the left of a
        ' placed triangle, at its Left − 30. It meets that triangle's left side (g key, codes 3 or
        ' 4), and the value goes to chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: a candidate at Left 100 puts the target at Left 70. A
                                ' drop at Left 63 with the same Top gives −7 and fits.
                                If triangle11_2.Top - ctrl.Top <= 10 And triangle11_2.Top - ctrl.Top >= -10 And triangle11_2.Left - (ctrl.Left - 30) <= 10 And triangle11_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle11_2.Top = ctrl.Top
                                        triangle11_2.Left = ctrl.Left - 30
                                        triangle11_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only here; this handler neither
                                        ' resets it nor reads it.
                                        gauche = 1
                                    Else
                                        ' As in the first pass, an incompatible side sends the
                                        ' piece home and stops the handler.
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left


                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next


            'si le triangle est placé à gauche !!!!!!!!!!


            If trg2 = 1 Then
                ' With the first neighbour on the right, the side check now looks 30 pixels to the
                ' left. There the neighbour's right side (d key, codes 2 or 4) meets this piece's
                ' left side, and its value goes to chiffre3d.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' After the snap to Left − 30, the piece's Left minus 30 lands
                                    ' exactly on a triangle one grid step further left.
                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next


                    Next
                Next
            End If


            ' The upper-neighbour check is the same as for the first placement and also writes
            ' chiffre4b; only the flag, trh2, differs.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle11_2.Top - 53 = ctrl3.Top And triangle11_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else

                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If

            ' Same occupancy check as for the first placement. It also runs when no neighbour was
            ' found, in which case the piece has not been moved.
            For h = 1 To 61
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub
                                End If


                            End If

                        End If

                    Next

                Next
            Next


            ' Form for the second placement: row 1 is chiffre2g with chiffre1d (8), row 2 is
            ' chiffre3d with chiffre1g (5), row 3 is chiffre4b with chiffre1h (1).
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()


                'calcul de la ligne 1 à jusqu'à 3 chiffres !!!!!!!!!!!


                If operation = 1 Then   'ADDITION

                    'on met en place les chiffres dans le module calculs en s'assurant de mettre le triangle de gauche en 1er et de droite en 2ème

                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"


                ElseIf operation = 2 Then  'SOUSTRACTION

                    ' chiffre2g = 6 against chiffre1d = 8 takes the Else branch and shows 8 − 6.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If

                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then 'MULTIPLICATION

                    ' Each multiplication row draws its own 1-or-2 order, as in the first
                    ' placement.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then  'DIVISION

                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"

                End If

                'calcul ligne 2

                If trd2 = 1 Then
                    If operation = 1 Then   'ADDITION

                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then  'SOUSTRACTION

                        ' chiffre3d = 5 equals chiffre1g, so the Else branch shows 5 − 5, where
                        ' the order makes no difference.
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then 'MULTIPLICATION

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then  'DIVISION

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                'calcul ligne 3

                If trh2 = 1 Then
                    If operation = 1 Then   'ADDITION

                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then  'SOUSTRACTION

                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then 'MULTIPLICATION

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then  'DIVISION

                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"

                    End If
                End If

                ' Rows 2 and 3 that were not found are blanked exactly as in the first placement.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calc.total.Text = "/"
                    calc.total.Enabled = False

                End If

                ' Multiplier labels follow the trd2 and trh2 flags of this placement.
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        'si le triangle est placé pour former un nombre à 3 chiffres'

        If trg1 = 0 And trg2 = 0 Then
            ' Third placement, tried only when both side placements failed: the piece goes 53
            ' pixels below a placed triangle at the same Left. It meets that triangle's bottom
            ' side (b key, codes 1 or 4), and the value goes to chiffre2b.
            For a = 1 To 61
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle11_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()

                                ' The 53-pixel offset is subtracted before the ±10 test. Example:
                                ' a candidate at Top 100 and Left 60 with a drop at Top 160 and
                                ' Left 55 gives 160 − 100 − 53 = 7 and −5. The piece therefore
                                ' snaps to Top 153, Left 60.
                                If triangle11_2.Top - ctrl.Top - 53 <= 10 And triangle11_2.Top - ctrl.Top - 53 >= -10 And triangle11_2.Left - ctrl.Left <= 10 And triangle11_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Exact offsets again, so the two side checks below can
                                        ' compare positions with equality.
                                        triangle11_2.Top = ctrl.Top + 53
                                        triangle11_2.Left = ctrl.Left
                                        triangle11_2.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle11_2.Top = triangle11_1.Top
                                        triangle11_2.Left = triangle11_1.Left


                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Under an upper neighbour, a placed triangle 30 pixels to the left contributes its
            ' right side (d key) to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle11_2.Left - 30 = ctrl2.Left And triangle11_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next


                    Next
                Next
            End If

            ' A placed triangle 30 pixels to the right contributes its left side (g key) to
            ' chiffre4g and sets trh3. Row 3 of this form is therefore a side pairing, not a
            ' vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Plain equality matches only a triangle on the same Top
                                    ' exactly one grid step to the right.
                                    If triangle11_2.Left + 30 = ctrl3.Left And triangle11_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle11_2.Top = triangle11_1.Top
                                            triangle11_2.Left = triangle11_1.Left
                                            triangle11_2.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next
            End If


            ' Occupancy check before the third form, under the same rule as the two above.
            For h = 1 To 61
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle11_2.Top = ctrl4.Top And triangle11_2.Left = ctrl4.Left And ctrl4.Name <> "triangle11_2" Then
                                    triangle11_2.Enabled = True
                                    triangle11_2.Top = triangle11_1.Top
                                    triangle11_2.Left = triangle11_1.Left
                                    triangle11_2.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Row 1 pairs the upper triangle's bottom value chiffre2b with chiffre1h (1), row 2
            ' pairs chiffre3d with chiffre1g (5), and row 3 pairs chiffre4g with chiffre1d (8).
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()


                'calcul de la ligne 1 à jusqu'à 3 chiffres !!!!!!!!!!!


                If operation = 1 Then   'ADDITION

                    'on met en place les chiffres dans le module calculs en s'assurant de mettre le triangle de gauche en 1er et de droite en 2ème

                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"


                ElseIf operation = 2 Then  'SOUSTRACTION

                    ' chiffre2b = 4 against chiffre1h = 1 shows 4 − 1.
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If

                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then 'MULTIPLICATION

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"

                ElseIf operation = 4 Then  'DIVISION

                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"

                End If

                'calcul ligne 2

                If trd3 = 1 Then
                    If operation = 1 Then   'ADDITION

                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then  'SOUSTRACTION

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then 'MULTIPLICATION

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then  'DIVISION

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                'calcul ligne 3

                If trh3 = 1 Then
                    ' Row 3 here uses chiffre4g, which is set only by the right-hand check of this
                    ' placement.
                    If operation = 1 Then   'ADDITION

                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then  'SOUSTRACTION

                        ' chiffre4g = 8 equals chiffre1d, so the Else branch puts chiffre1d first.
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then 'MULTIPLICATION

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"

                    ElseIf operation = 4 Then  'DIVISION

                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked and disabled, as in the two placements
                ' above.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calc.total.Text = "/"
                    calc.total.Enabled = False

                End If

                ' Multiplier labels follow the trd3 and trh3 flags of this placement.
                If chiffremultiple = 1 Then

                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' No placement succeeded, which includes any drop too low for the socle1 test, so the
        ' piece returns to triangle11_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_2.Top = triangle11_1.Top
            triangle11_2.Left = triangle11_1.Left
        End If

        ' A successful placement adds one to the placed-piece count and shows it in compteur.
        ' Paths that ended in Exit Sub never reach this point, so a refused drop is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
