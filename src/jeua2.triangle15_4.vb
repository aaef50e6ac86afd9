' Handles the release of the dragged triangle15_4 tile on Panel1. It tries to snap the tile next
' to an already placed tile, checks that each touching edge has an accepted color code, and on
' success opens a calculseul form with one calculation per touching edge. Placement is tried in a
' fixed order: to the right of a placed tile, then to its left, then below it, and each later
' attempt runs only when the earlier ones placed nothing. Form-level fields carry the state: the
' trg, trd and trh flags record which edges matched, the chiffre fields hold edge values, and
' operation, chiffremultiple and nombrechiffre shape the form.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' A rejected drop puts the tile back at the position of triangle15_1, either through an early
    ''' Return or through the check at the end. An accepted drop leaves the tile disabled at its
    ''' snapped position and raises the counter. Each Return leaves the whole handler, so after a
    ''' mismatch none of the later scans, the calculseul form or the counter update run.
    ''' </summary>
    Private Sub triangle15_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_4.MouseUpEvent
        ' Button 2 is the right button: the drag tile is swapped for triangle15_5, brought to the
        ' front. It then returns, so the placement checks below do not run for
        ' triangle15_4.
        If e.button = 2 Then
            triangle15_4.Visible = False
            triangle15_5.Visible = True
            triangle15_5.BringToFront()
            Return
        End If

        ' Only a left-button release clears _mouseDown. A release with any button other than 1 or
        ' 2 still runs every placement check below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine match flags are form-level fields, so they are cleared on every release.
        ' Otherwise a flag left at 1 by an earlier drop would steer which attempt runs and which
        ' form rows get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own edge values: 5 on its g side and 4 on its d and h sides. Each
        ' one is paired in a form row with the value on the neighbour edge that touches it.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 4
        ' First attempt: look for a placed tile whose right side the drop lands against. Only
        ' names with odd suffixes 1, 3 and 5 over rows 1 to 61 are tested as neighbours. For each
        ' name, every control in Panel1 is compared by name, so a name with no control is simply
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Mid(triangle, 9, 12) skips the eight letters of the word triangle and keeps the
                ' rest. For example, triangle15_3 gives 15_3, and couleur1 becomes coul15_3d.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count, which is how placed tiles are marked. The
                        ' drop must also sit higher than socle1.Top minus one tile height, so a
                        ' release over the base area finds no neighbour in this scan.
                        If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so these three steps must stay in this order.
                            couleur_triangle()
                            ' The snap window is 10 px each way around the spot 30 px to the right
                            ' of the placed tile. Example: with the placed tile at Left 100, Top
                            ' 200, a drop at Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 =
                            ' -5. Both are in range, so the tile snaps to Left 130, Top 200.
                            If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left + 30) <= 10 And triangle15_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts only color codes 3 and 4. Any other code sends
                                ' the tile back to triangle15_1 and ends the handler before any
                                ' form opens.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre is set to the same edge name before chiffrage is
                                    ' called, and chiffred is read right after the call. It
                                    ' becomes chiffre2d, the value paired with chiffre1g in the
                                    ' first form row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap happens inside the scan, so later names are
                                    ' compared against the new position. If another placed tile
                                    ' also falls in the window, the tile snaps again and chiffre2d
                                    ' is overwritten.
                                    triangle15_4.Top = ctrl.Top
                                    triangle15_4.Left = ctrl.Left + 30
                                    ' Disabling the tile puts it in the same state that every scan
                                    ' uses to recognise placed tiles.
                                    triangle15_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Mismatch path: the tile goes back to the position of
                                    ' triangle15_1.
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left

                                    Return
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Second scan, run only after a snap to the right of a tile. A placed tile exactly 30 px
        ' to the right of triangle15_4, at the same Top, is a neighbour on its d side. Exact
        ' equality works here because the position was just copied from a neighbour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour's g edge is the one that touches this tile's d
                                ' edge, whose value is chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle15_4.Left + 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                    ' A g edge accepts codes 1 and 4. A match stores chiffreg into
                                    ' chiffre3g and sets trd1; any other code undoes the
                                    ' placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was already snapped and disabled, so it is both
                                        ' moved back and re-enabled before the handler exits.
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third scan: a placed tile 53 px higher at the same Left sits above this tile, and its b
        ' value is paired with chiffre1h. Example: a tile snapped at Top 200, Left 130 looks for a
        ' placed tile at Top 147, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                    ' A b edge accepts codes 2 and 4. Any other code moves the
                                    ' tile back, re-enables it and exits.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        ' chiffre4b is written by this attempt and by the second
                                        ' one. Only the attempt that actually runs fills it, so it
                                        ' cannot carry a value from the other attempt in the same
                                        ' call.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over even-suffixed names 2, 4 and 6. If a placed even-suffixed tile sits
        ' at exactly the same Top and Left, the drop is undone. It runs whatever the first attempt
        ' found, so with no snap it compares the raw drop position. triangle15_4 has suffix 4 and
        ' is disabled once snapped, so its own name must be excluded or it would always match
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                ' The tile is moved back and enabled again, so later scans no
                                ' longer count it as placed.
                                triangle15_4.Enabled = True
                                triangle15_4.Top = triangle15_1.Top
                                triangle15_4.Left = triangle15_1.Left
                                triangle15_4.Enabled = True
                                Return
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' The calculation form is built only when the first attempt placed the tile. Its fields
        ' are filled after Show, so they are set on a form that is already open.
        If trg1 = 1 Then
            Dim calculseul6 As New calculseul
            calculseul6.Show()
            ' Row 1 pairs the neighbour's d value, chiffre2d, with this tile's g value, chiffre1g.
            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives the colon. Any
            ' other value leaves row 1 without operands or sign.
            If operation = 1 Then
                calculseul6.chiffre1.Text = chiffre2d
                calculseul6.chiffre2.Text = chiffre1g
                calculseul6.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater goes first. Example:
                ' chiffre2d 3 and chiffre1g 5 give 5 - 3. On a tie, the else branch puts chiffre1g
                ' first, which shows the same two values.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If

                calculseul6.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. A 1 keeps the neighbour's value first and a 2 swaps the
                ' order. Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If

                calculseul6.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater operand first. For values 2 and 8 the row reads 8
                ' : 2, whichever side each value came from.
                If chiffre2d > chiffre1g Then
                    calculseul6.chiffre1.Text = chiffre2d
                    calculseul6.chiffre2.Text = chiffre1g
                Else
                    calculseul6.chiffre1.Text = chiffre1g
                    calculseul6.chiffre2.Text = chiffre2d
                End If

                calculseul6.signe1.Text = ":"
            End If


            ' Row 2 exists only when a neighbour was also found on the d side. Its g value,
            ' chiffre3g, is paired with chiffre1d using the same sign and ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul6.chiffre3.Text = chiffre3g
                    calculseul6.chiffre4.Text = chiffre1d
                    calculseul6.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If

                    calculseul6.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' This coin toss is separate from row 1's, so the two rows can end up in
                    ' different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If

                    calculseul6.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul6.chiffre3.Text = chiffre3g
                        calculseul6.chiffre4.Text = chiffre1d
                    Else
                        calculseul6.chiffre3.Text = chiffre1d
                        calculseul6.chiffre4.Text = chiffre3g
                    End If

                    calculseul6.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the b value of the tile above, chiffre4b, with this tile's h value,
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul6.chiffre5.Text = chiffre4b
                    calculseul6.chiffre6.Text = chiffre1h
                    calculseul6.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If
                    calculseul6.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If

                    calculseul6.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                    Else
                        calculseul6.chiffre5.Text = chiffre1h
                        calculseul6.chiffre6.Text = chiffre4b
                    End If

                    calculseul6.signe3.Text = ":"
                End If


            End If
            ' A row with no matching neighbour shows a slash in its operands and result, and its
            ' result box is disabled, so the form asks only for calculations that exist.
            If trd1 = 0 Then
                calculseul6.chiffre3.Text = "/"
                calculseul6.chiffre4.Text = "/"
                calculseul6.resultat2.Text = "/"
                calculseul6.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul6.chiffre5.Text = "/"
                calculseul6.chiffre6.Text = "/"
                calculseul6.resultat3.Text = "/"
                calculseul6.resultat3.Enabled = False
            End If
            ' The total is disabled only when row 1 is the sole calculation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul6.total.Text = "/"
                calculseul6.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row puts nombrechiffre followed by x before
            ' both operands. Rows that show a slash keep their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul6.m1.Text = nombrechiffre & " x"
                calculseul6.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul6.m3.Text = nombrechiffre & " x"
                    calculseul6.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul6.m5.Text = nombrechiffre & " x"
                    calculseul6.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If
        ' Second attempt, reached only when the first found no placed tile in its window. The drop
        ' is tried against the left side of a placed tile, 30 px to its left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' This window mirrors the first one, with the target spot at
                                ' ctrl.Left - 30. Example: with the placed tile at Left 100, Top
                                ' 200, a drop at Left 64, Top 208 gives 64 - 70 = -6 and 208 - 200
                                ' = 8, so the tile snaps to Left 70, Top 200.
                                If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left - 30) <= 10 And triangle15_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the placed tile's g edge touches this tile's d edge, so
                                    ' codes 1 and 4 are accepted, and the value goes to chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_4.Top = ctrl.Top
                                        triangle15_4.Left = ctrl.Left - 30
                                        triangle15_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never cleared
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left

                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The other side's neighbour now lies 30 px to the left at the same Top. Its d edge
            ' meets this tile's g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        ' A d edge accepts codes 3 and 4. A match stores chiffred
                                        ' into chiffre3d; any other code moves the tile back,
                                        ' re-enables it and exits.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same above-tile test as in the first attempt, 53 px higher at the same
            ' Left, and it stores into chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()
                                    If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt. It runs here whether or not this
            ' attempt placed the tile.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Return
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for the second attempt: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Signs and
            ' ordering follow the same rules as before.
            If trg2 = 1 Then
                Dim calculseul6 As New calculseul
                calculseul6.Show()
                If operation = 1 Then
                    calculseul6.chiffre1.Text = chiffre2g
                    calculseul6.chiffre2.Text = chiffre1d
                    calculseul6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The greater operand goes first, so with chiffre2g 2 and chiffre1d 4 the row
                    ' reads 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul6.chiffre1.Text = chiffre2g
                        calculseul6.chiffre2.Text = chiffre1d
                    Else
                        calculseul6.chiffre1.Text = chiffre1d
                        calculseul6.chiffre2.Text = chiffre2g
                    End If

                    calculseul6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre1.Text = chiffre2g
                        calculseul6.chiffre2.Text = chiffre1d
                    Else
                        calculseul6.chiffre1.Text = chiffre1d
                        calculseul6.chiffre2.Text = chiffre2g
                    End If

                    calculseul6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul6.chiffre1.Text = chiffre2g
                        calculseul6.chiffre2.Text = chiffre1d
                    Else
                        calculseul6.chiffre1.Text = chiffre1d
                        calculseul6.chiffre2.Text = chiffre2g
                    End If

                    calculseul6.signe1.Text = ":"
                End If


                ' Row 2 is filled only if the left-side neighbour matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul6.chiffre3.Text = chiffre3d
                        calculseul6.chiffre4.Text = chiffre1g
                        calculseul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = ":"
                    End If


                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul6.chiffre5.Text = chiffre4b
                        calculseul6.chiffre6.Text = chiffre1h
                        calculseul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul6.chiffre5.Text = chiffre4b
                            calculseul6.chiffre6.Text = chiffre1h
                        Else
                            calculseul6.chiffre5.Text = chiffre1h
                            calculseul6.chiffre6.Text = chiffre4b
                        End If
                        calculseul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul6.chiffre5.Text = chiffre4b
                            calculseul6.chiffre6.Text = chiffre1h
                        Else
                            calculseul6.chiffre5.Text = chiffre1h
                            calculseul6.chiffre6.Text = chiffre4b
                        End If

                        calculseul6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul6.chiffre5.Text = chiffre4b
                            calculseul6.chiffre6.Text = chiffre1h
                        Else
                            calculseul6.chiffre5.Text = chiffre1h
                            calculseul6.chiffre6.Text = chiffre4b
                        End If

                        calculseul6.signe3.Text = ":"
                    End If


                End If
                ' Rows without a neighbour get slashes and a disabled result box, as in the first
                ' attempt.
                If trd2 = 0 Then
                    calculseul6.chiffre3.Text = "/"
                    calculseul6.chiffre4.Text = "/"
                    calculseul6.resultat2.Text = "/"
                    calculseul6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul6.chiffre5.Text = "/"
                    calculseul6.chiffre6.Text = "/"
                    calculseul6.resultat3.Text = "/"
                    calculseul6.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul6.total.Text = "/"
                    calculseul6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul6.m1.Text = nombrechiffre & " x"
                    calculseul6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul6.m3.Text = nombrechiffre & " x"
                        calculseul6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul6.m5.Text = nombrechiffre & " x"
                        calculseul6.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If
        ' Third attempt, run only when neither side attempt placed the tile. The tile is tried
        ' directly below a placed tile, 53 px lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies here as in the first
                            ' two attempts.
                            If ctrl.Enabled = False And triangle15_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' Both tile.Top - ctrl.Top - 53 and tile.Left - ctrl.Left must lie
                                ' within 10. Example: with the placed tile at Top 100, Left 60, a
                                ' drop at Top 158, Left 55 gives 158 - 100 - 53 = 5 and 55 - 60 =
                                ' -5, so the tile snaps to Top 153, Left 60.
                                If triangle15_4.Top - ctrl.Top - 53 <= 10 And triangle15_4.Top - ctrl.Top - 53 >= -10 And triangle15_4.Left - ctrl.Left <= 10 And triangle15_4.Left - ctrl.Left >= -10 Then
                                    ' The placed tile's b edge meets this tile's h edge, so codes
                                    ' 2 and 4 are accepted, and the value goes to chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle15_4.Top = ctrl.Top + 53
                                        triangle15_4.Left = ctrl.Left
                                        triangle15_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left

                                        Return
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' After a snap below, the neighbour 30 px to the left is matched on its d edge, into
            ' chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour 30 px to the right is matched on its g edge, into chiffre4g and trh3.
            ' In this attempt the third row holds that right-side pair, not a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle15_4.Left + 30 = ctrl3.Left And triangle15_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Return
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again whenever this third attempt is reached.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Return
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for the third attempt: chiffre2b with chiffre1h, chiffre3d with chiffre1g,
            ' and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul6 As New calculseul
                calculseul6.Show()
                If operation = 1 Then
                    calculseul6.chiffre1.Text = chiffre2b
                    calculseul6.chiffre2.Text = chiffre1h
                    calculseul6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b
                    End If

                    calculseul6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b
                    End If

                    calculseul6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul6.chiffre1.Text = chiffre2b
                        calculseul6.chiffre2.Text = chiffre1h
                    Else
                        calculseul6.chiffre1.Text = chiffre1h
                        calculseul6.chiffre2.Text = chiffre2b

                    End If

                    calculseul6.signe1.Text = ":"
                End If

                If trd3 = 1 Then


                    If operation = 1 Then
                        calculseul6.chiffre3.Text = chiffre3d
                        calculseul6.chiffre4.Text = chiffre1g
                        calculseul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul6.chiffre3.Text = chiffre3d
                            calculseul6.chiffre4.Text = chiffre1g
                        Else
                            calculseul6.chiffre3.Text = chiffre1g
                            calculseul6.chiffre4.Text = chiffre3d
                        End If

                        calculseul6.signe2.Text = ":"
                    End If


                End If

                ' Row 3 is filled only if the right-side neighbour matched.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul6.chiffre5.Text = chiffre4g
                        calculseul6.chiffre6.Text = chiffre1d
                        calculseul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If
                        calculseul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If

                        calculseul6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul6.chiffre5.Text = chiffre4g
                            calculseul6.chiffre6.Text = chiffre1d
                        Else
                            calculseul6.chiffre5.Text = chiffre1d
                            calculseul6.chiffre6.Text = chiffre4g
                        End If
                        calculseul6.signe3.Text = ":"
                    End If


                End If
                If trd3 = 0 Then
                    calculseul6.chiffre3.Text = "/"
                    calculseul6.chiffre4.Text = "/"
                    calculseul6.resultat2.Text = "/"
                    calculseul6.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul6.chiffre5.Text = "/"
                    calculseul6.chiffre6.Text = "/"
                    calculseul6.resultat3.Text = "/"
                    calculseul6.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul6.total.Text = "/"
                    calculseul6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul6.m1.Text = nombrechiffre & " x"
                    calculseul6.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul6.m3.Text = nombrechiffre & " x"
                        calculseul6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul6.m5.Text = nombrechiffre & " x"
                        calculseul6.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No attempt placed the tile, so it goes back to the position of triangle15_1. Drops that
        ' ended in a Return never reach this line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_4.Top = triangle15_1.Top
            triangle15_4.Left = triangle15_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' leave the count unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
