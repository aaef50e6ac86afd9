' Handles the mouse release on tile triangle5_4. A right click swaps it for triangle5_5. Any other
' button tries to snap the tile against a disabled odd-numbered tile, which this handler treats as
' placed. It tries three positions in a fixed order: to the right of that tile, then to its left,
' then below it. Each position checks that the two touching edges accept each other through
' couleur_triangle and couleur, then looks for the other two neighbours. It then rejects any
' overlap with a disabled even-numbered tile, and finally opens a calculseul form with one
' calculation row per matched edge. All the data passes through shared fields: couleur1 goes in
' before couleur_triangle and couleur comes out, and chiffre goes in before chiffrage and
' chiffreg, chiffred or chiffreb come out. The trg, trd and trh flags record which edges matched.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' A drop can end in one of two ways. On rejection the tile goes back to triangle5_1's position
    ''' and the method exits early. On acceptance the tile is snapped, disabled, and a calculseul
    ''' form is shown, and the counter is increased only on this path.
    ''' </summary>
    Private Sub triangle5_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_4.MouseUpEvent
        ' Button 2 is the right button. It hides this tile and shows triangle5_5 in its place, and
        ' the placement logic below does not run on triangle5_4.
        If e.button = 2 Then
            triangle5_4.Visible = False
            triangle5_5.Visible = True
            triangle5_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other non-right buttons still run the
        ' whole placement below but leave _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this method. They must be cleared on every release,
        ' or a match from an earlier drop would still steer the branches and fill form rows below.
        ' trg, trd and trh mean: first edge, second neighbour and third neighbour for placement 1,
        ' 2 or 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle5_4's own edge values and the second operand of every row. 6 pairs
        ' with a neighbour's right-edge value ("d"), 8 with a left-edge value ("g"), and 7 with a
        ' "b" value from the tile above or below.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1h = 7

        ' Placement 1 walks 61 x 3 candidate names with odd suffixes 1, 3 and 5. For each name it
        ' compares every control directly inside Panel1, so it only finds controls whose Name
        ' equals the built string.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Concatenation builds names such as "triangle12_3". Even suffixes (2, 4, 6) are
                ' never anchors here; they are only checked later for overlap.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A placed tile counts only when triangle5_4's top is higher than
                        ' socle1.Top minus one tile height. If the drop is lower, no anchor can
                        ' match and the tile ends up back at its home position.
                        If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8-character "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur_triangle runs for every disabled odd tile,
                            ' before the position test, so couleur always reflects the tile
                            ' currently being tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This accepts a drop within 10 px, in both directions, of the spot 30
                            ' px right of the placed tile. With ctrl at Left 200 and Top 100, a
                            ' drop at Left 236 and Top 95 gives 236 - 230 = 6 and 95 - 100 = -5,
                            ' so the tile snaps to (230, 100).
                            If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left + 30) <= 10 And triangle5_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The placed tile's right edge must read 3 or 4. Across this
                                ' handler, 4 is accepted on every edge, 2 on left edges and 1 on
                                ' "b" edges. Any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must carry the same edge key before chiffrage runs.
                                    ' The value it leaves in chiffred is copied at once into
                                    ' chiffre2d, which the form's first row reads.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is snapped to the exact offset. The neighbour scans
                                    ' below use exact equality, so they depend on this alignment.
                                    triangle5_4.Top = ctrl.Top
                                    triangle5_4.Left = ctrl.Left + 30
                                    ' Disabling makes triangle5_4 pass the same Enabled = False
                                    ' test this handler applies to placed tiles. This is also why
                                    ' the overlap scan must exclude its own name.
                                    triangle5_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle5_1's
                                    ' position. Exit Sub skips the form and the counter.
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left

                                    Exit Sub

                                End If

                            End If
                        End If

                    End If
                Next
            Next

        Next
        ' This runs only after a snap, looking for a second placed tile exactly one step, 30 px,
        ' to the right of the snapped tile. Its left-edge ("g") value will pair with 8.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' couleur1 uses the "g" key here because the neighbour touches
                            ' triangle5_4 with its left edge.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This test needs exact equality, not a 10 px window. With the
                                ' tile at Left 230, only a tile at Left 260 on the same Top
                                ' counts.
                                If triangle5_4.Left + 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                    ' A failing value here undoes the snap. The tile goes home and
                                    ' is re-enabled, because the step above had disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is copied right away into chiffre3g, which
                                        ' feeds the form's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        triangle5_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If
        ' This looks for a placed tile one row up: exactly 53 px above and at the same Left. Its
        ' "b" value pairs with 7.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with triangle5_4 at Top 153, only a placed tile at
                                ' Top 100 on the same Left matches.
                                If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then

                                    ' The "b" edge accepts 1 or 4. Any other value rejects the
                                    ' whole drop, even if the side neighbours matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        ' The tile is re-enabled, as in the other neighbour
                                        ' rejections, so a rejected tile can take part in later
                                        ' drops.
                                        triangle5_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If
        ' This overlap check runs whether or not a snap happened. It covers the even-suffixed
        ' tiles 2, 4 and 6 that the anchor scans skip.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Any disabled even tile at exactly the same position rejects the
                            ' drop. The name test is needed because triangle5_4 is itself in this
                            ' even set and is disabled after a snap, so without it the tile would
                            ' always collide with itself.
                            If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                triangle5_4.Enabled = True
                                triangle5_4.Top = triangle5_1.Top
                                triangle5_4.Left = triangle5_1.Left
                                triangle5_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next

        Next
        ' The form for placement 1 has three rows. Row 1 is the anchor's "d" value with 6, row 2
        ' the right neighbour's "g" value with 8, and row 3 the upper tile's "b" value with 7.
        If trg1 = 1 Then
            ' A new calculseul form opens on each accepted drop. Show does not block, so the
            ' fields below are filled after the form is already visible.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' The operation codes, as the sign labels show, are 1 "+", 2 "-", 3 "x" and 4 ":". Any
            ' other value leaves row 1's operands and sign as the form's own defaults.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first. With chiffre2d = 3 and chiffre1g =
                ' 6, row 1 shows 6 - 3. When the values are equal, the Else branch gives the same
                ' display.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, so the order below changes between
                ' drops.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2.
                ' For example, Rnd = 0.7 gives 2.4, which becomes 2, and the tile's own value is
                ' written first.
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division also writes the larger operand first, the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If
            ' Row 2 is filled only when a right-hand neighbour was found. Otherwise it is set to
            ' "/" further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g

                    calculseul1.chiffre4.Text = chiffre1d


                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' This uses the same larger-first rule as row 1, here between the neighbour's
                    ' left value and 8.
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
                    ' Each multiplication row draws its own order, so the rows of one form can
                    ' come out in different orders.
                    mul = CInt(Int((2 * Rnd()) + 1))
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


            ' Row 3 comes from the tile above. Its "b" value is chiffre4b and the tile's own 7 is
            ' the other operand.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' This is the larger-first rule again. With chiffre4b = 9 and chiffre1h = 7,
                    ' the row reads 9 - 7.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
            ' A missing neighbour row shows "/" in both operands and the result, and its result
            ' box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' The same treatment applies to row 3 when no tile sits above.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If


            ' The total is blanked and disabled only when both extra rows are missing. A form with
            ' at least two rows keeps its total usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If


            ' When chiffremultiple is 1, each shown operand label is prefixed with nombrechiffre
            ' followed by " x". Rows 2 and 3 get this only if they exist.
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

        ''''''' traingle5_4
        If trg1 = 0 Then
            ' Placement 2 runs only when placement 1 found no anchor. It looks for a placed tile
            ' to the right of the drop, so the tile goes 30 px to its left and the anchor's left
            ' ("g") edge is the one tested.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with ctrl at Left 200 and Top 100, the target spot
                                ' is Left 170. A drop at Left 163 and Top 108 gives -7 and 8, both
                                ' inside the 10 px window.
                                If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left - 30) <= 10 And triangle5_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left edge must read 2 or 4. Anything else sends
                                    ' the tile home and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is saved as chiffre2g for row 1 of this
                                        ' placement's form, where it pairs with 8.
                                        chiffre2g = chiffreg
                                        triangle5_4.Top = ctrl.Top
                                        triangle5_4.Left = ctrl.Left - 30
                                        triangle5_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. It is not read in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next

            ' This looks for a second placed tile exactly 30 px to the left. Its right ("d") value
            ' pairs with 6.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact equality is required again. With the tile at Left 170,
                                    ' only a tile at Left 140 on the same Top counts.
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            ' This rejection also re-enables the tile, undoing the
                                            ' disable from the snap.
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' The upper-neighbour check is the same as in placement 1 and also writes chiffre4b
            ' and the third-row flag.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The tile above must sit exactly 53 px higher on the same
                                    ' Left.
                                    If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' This repeats the even-tile overlap check for this placement and runs even when trg2
            ' stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                    triangle5_4.Enabled = True
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' This form's rows are: anchor "g" value with 8, left neighbour "d" value with 6, and
            ' upper "b" value with 7.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger first. With chiffre2g = 4 and chiffre1d = 8, row 1 reads 8 - 4.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 2 exists only when the left neighbour matched. It uses chiffre3d and the
                ' tile's own 6.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 3 uses chiffre4b and 7, the same pair as placement 1's third row.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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

                ' As in placement 1, missing rows show "/" and their result boxes are disabled.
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
                ' The total is disabled only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If

                ' The nombrechiffre prefix applies only to rows that were actually filled.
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

        '''''triangle5_4


        If trg1 = 0 And trg2 = 0 Then
            ' Placement 3 runs only when neither side placement anchored. It puts the tile 53 px
            ' below a placed tile, so the anchor's "b" edge is the one tested.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, with ctrl at Top 100 and Left 200, a drop at Top
                                ' 150 and Left 205 gives 150 - 100 - 53 = -3 and 5. Both are
                                ' within 10, so the tile snaps to (153, 200).
                                If triangle5_4.Top - ctrl.Top - 53 <= 10 And triangle5_4.Top - ctrl.Top - 53 >= -10 And (triangle5_4.Left - ctrl.Left <= 10 And triangle5_4.Left - ctrl.Left >= -10) Then

                                    ' The "b" edge accepts 1 or 4, the same values as the
                                    ' upper-neighbour checks in the other placements.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_4.Top = ctrl.Top + 53
                                        triangle5_4.Left = ctrl.Left
                                        triangle5_4.Enabled = False
                                        ' From here the flags are reused differently: trd3 marks
                                        ' the left neighbour and trh3 the right one, not a tile
                                        ' above.
                                        trg3 = 1
                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' This looks for a placed tile exactly 30 px to the left. Its "d" value becomes
            ' chiffre3d and pairs with 6.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' This uses exact coordinates after the snap. With the tile at
                                    ' Left 200, only Left 170 on Top 153 counts.
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' This looks for a placed tile exactly 30 px to the right. Its "g" value becomes
            ' chiffre4g and pairs with 8.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A mismatched value on this right neighbour rejects the drop,
                                    ' and the tile is re-enabled.
                                    If triangle5_4.Left + 30 = ctrl3.Left And triangle5_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If
            ' This is the same even-tile overlap rejection, applied after placement 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                    triangle5_4.Enabled = True
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next

            Next
            ' This form's rows are: anchor "b" value with 7, left neighbour with 6, and right
            ' neighbour with 8.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger first. With chiffre2b = 2 and chiffre1h = 7, row 1 reads 7 - 2.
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
                    mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 2 is filled from the left neighbour only when trd3 was set.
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
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' Row 3 here holds the right neighbour's chiffre4g against 8, not an upper tile.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' Larger first. With chiffre4g = 9 and chiffre1d = 8, the row reads 9 - 8.
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If

                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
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
                ' As in the other forms, each missing row shows "/" and has its result box
                ' disabled.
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
                ' The total is disabled only when both neighbour rows are absent.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The prefix goes on the first row always, and on the other rows only when their
                ' neighbour was found.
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
        ' No anchor in any placement, for example a drop too low or more than 10 px from every
        ' valid spot, sends the tile home. The tile stays enabled because no snap happened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_4.Top = triangle5_1.Top
            triangle5_4.Left = triangle5_1.Left

        End If
        ' Only a drop that reaches this point with some anchor increases the count by one. Every
        ' rejection exits earlier, so a rejected drop never increases it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
