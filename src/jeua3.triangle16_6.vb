' Handles the release of the draggable tile triangle16_6 on Panel1. A right release swaps it for
' triangle16_1. A left release tries to dock it against a disabled control named triangle<a>_<b>
' with an odd b. On success it opens a calculseul form filled with the number pairs that meet at
' each touching edge. Docking is tried in a fixed order: 30 px right of an anchor, then 30 px left
' of one, then 53 px below one; each later attempt runs only when the earlier flags are still 0,
' so at most one form opens per release. couleur_triangle and chiffrage are driven through shared
' fields: couleur1 or chiffre is set before each call, and couleur or chiffreg/chiffred/chiffreb
' is read after it. A color mismatch or an overlap returns the piece to triangle16_1's Top and
' Left and ends the handler before the counter is touched.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle16_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_6.MouseUpEvent
        ' A right click hides this tile and shows triangle16_1 in front instead. The placement logic
        ' below does not run after a right release.
        If e.button = 2 Then
            triangle16_6.Visible = False
            triangle16_1.Visible = True
            triangle16_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1, but the placement code below runs for every
        ' button except 2, so a release of another button still tries to dock the tile.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on every release because the form-filling code reads them to
        ' decide which rows to show. trg1..trg3 record which docking attempt anchored the tile,
        ' and trd/trh record whether the second and third edge partners of that attempt were
        ' found; stale values from an earlier release would add rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this tile's three edges and are constant in this handler.
        ' chiffre1g is paired with a partner's right (d) number, chiffre1d with a partner's left
        ' (g) number, and chiffre1h with a partner's b number.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 8

        ' Attempt 1 docks the tile to the right of an anchor. a runs over 1..61 and b over 1, 3,
        ' 5, so only odd-suffixed names are candidate anchors. Each of the 183 built names is
        ' compared with every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built from the loop counters, e.g. a = 12 and b = 3 give
                ' triangle12_3; names with no matching control simply never pass the next test.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Besides the name match, the test that follows requires the tile's Top to be
                    ' less than socle1.Top minus one triangle1_1 height. For example, socle1 at
                    ' 500 with a height of 53 accepts Tops up to 446, and nothing docks below that
                    ' line.
                    If ctrl.Name = triangle Then
                        'si la case du triangle est libre ET que triangle se trouve au-dessus du cadrillage
                        If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle" and
                            ' keeps the suffix, since 12 exceeds any suffix length here.
                            ' triangle3_5 therefore gives couleur1 = "coul3_5d", the key for that
                            ' anchor's right edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every disabled candidate, not only the
                            ' nearby one. couleur is tested right after, so the call has to leave
                            ' there the color for the key just placed in couleur1.
                            Call couleur_triangle()

                            ' The snap zone is 10 px inclusive on both axes around the spot 30 px
                            ' right of the anchor. With the anchor at Left 100, Top 200, a tile at
                            ' Left 135, Top 195 gives offsets 5 and -5 and docks; a tile at Left
                            ' 142 gives 12 and is ignored.
                            If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And (triangle16_6.Left - (ctrl.Left + 30)) <= 10 And (triangle16_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Colors 2 and 4 accept a right-edge partner. Any other color on
                                ' an in-range anchor rejects the drop outright, because the Else
                                ' branch exits before other anchors are scanned.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is driven by the same key through chiffre, and its
                                    ' result is read from chiffred on the next line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffre2d is the anchor's number that the form shows against
                                    ' this tile's chiffre1g in row 1.
                                    chiffre2d = chiffred

                                    ' The tile is set exactly on the snap spot, so the later
                                    ' neighbor and overlap checks can compare with plain equality
                                    ' instead of a tolerance. Disabling it is what the overlap
                                    ' scan treats as a placed even-suffixed tile.
                                    triangle16_6.Top = ctrl.Top
                                    triangle16_6.Left = ctrl.Left + 30
                                    triangle16_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection sends the tile back to triangle16_1's position.
                                    ' Because the handler exits here, no form opens and the
                                    ' counter is not incremented.
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the second edge of attempt 1. It looks for a disabled odd-suffixed tile exactly
        ' 30 px further right at the same Top, whose left (g) edge faces this tile's right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The key ends in "g" because the partner's left edge is the one
                                ' touching; e.g. triangle7_1 gives "coul7_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Exact equality works because the tile was just snapped. A tile
                                ' now at Left 130, Top 200 matches only a partner at Left 160, Top
                                ' 200.
                                If triangle16_6.Left + 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                    ' Colors 1 and 4 accept a left-edge partner. A mismatch undoes
                                    ' the dock already made: the tile goes home and is re-enabled,
                                    ' since the snap disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg is kept as chiffre3g for row 2, where it is
                                        ' paired with chiffre1d; trd1 switches that row on.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' This is the third edge of attempt 1. A partner exactly 53 px higher with the same Left,
        ' matched on its b key with colors 3 or 4, supplies chiffre4b for row 3. For example, tile
        ' Top 253 matches a partner at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                ' Top - 53 places the partner one row above; unlike the snap,
                                ' there is no tolerance here.
                                If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This undoes the dock in the same way as a mismatch on
                                        ' the left edge, re-enabling the tile before the exit.
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        triangle16_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The overlap check runs over even suffixes 2, 4, 6. If another disabled tile of that kind
        ' sits at exactly this Top and Left, the drop is undone. It runs whether or not attempt 1
        ' docked, and the name test is needed because this tile, once disabled by the snap, would
        ' always match itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' With a snapped tile at Left 130, Top 200, another disabled
                            ' triangle9_4 at that same Left and Top triggers the rollback.
                            If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                triangle16_6.Enabled = True
                                triangle16_6.Top = triangle16_1.Top
                                triangle16_6.Left = triangle16_1.Left
                                triangle16_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' The exercise is built only after all three edge checks and the overlap check have
        ' passed. A new calculseul instance is created for each successful drop and shown before
        ' its fields are filled.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation selects the arithmetic for every row: 1 is addition, 2 subtraction, 3
            ' multiplication, 4 division. With any other value, no sign or operands are written to
            ' the rows that were found.
            If operation = 1 Then
                ' Addition keeps a fixed order, with the anchor's number first and this tile's
                ' number second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so 2 and 7 become 7 - 2. A tie
                ' falls to Else, putting chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 because Rnd returns a value in [0, 1). This
                ' coin decides which operand is written first, since the order does not change a
                ' product.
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
                ' Division also puts the larger number first; 8 and 2 are written as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-side partner's g number, chiffre3g, with this tile's right
            ' number chiffre1d, using the same ordering rules per operation as row 1.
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
                    ' Each row draws its own coin, so rows 1 and 2 may show their operands in
                    ' different orders.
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


            ' Row 3 pairs the upper partner's b number, chiffre4b, with chiffre1h.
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

            ' Rows without a partner get "/" in both operands and in the answer box, and that box
            ' is disabled so it cannot be filled. Row 1 always exists once trg1 = 1, so it is
            ' never blanked.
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

            ' With neither extra row, the total box is disabled as well, leaving a single
            ' calculation on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a label built from nombrechiffre.
            ' For example, nombrechiffre 3 writes "3 x" to m1 and m2, and to m3..m6 only for the
            ' rows that were found.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) & " x"
                calcul.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) & " x"
                    calcul.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) & " x"
                    calcul.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If

        End If

        ' Attempt 2 runs only when attempt 1 did not dock. It places the tile 30 px to the left of
        ' an anchor, against the anchor's left (g) edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'si la case du triangle est libre ET que triangle se trouve au-dessus du cadrillage
                            If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The key suffix is "g" here because the anchor's left edge is the
                                ' one this tile touches.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' This is the same 10 px window, now around ctrl.Left - 30. An
                                ' anchor at Left 100 accepts tile Lefts 60 through 80.
                                If triangle16_6.Top - ctrl.Top <= 10 And triangle16_6.Top - ctrl.Top >= -10 And (triangle16_6.Left - (ctrl.Left - 30)) <= 10 And (triangle16_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' Colors 1 and 4 accept a left-edge anchor; any other color on
                                    ' an in-range anchor ends the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the anchor's number shown against chiffre1d
                                        ' in row 1 of this attempt's form.
                                        chiffre2g = chiffreg
                                        triangle16_6.Top = ctrl.Top
                                        triangle16_6.Left = ctrl.Left - 30
                                        triangle16_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This is the second edge of attempt 2. A partner exactly 30 px further left, matched
            ' on its right (d) edge with colors 2 or 4, gives chiffre3d to pair with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    ' For a tile snapped to Left 70, this matches only a partner
                                    ' at Left 40 with the same Top.
                                    If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The third edge is checked as in attempt 1: a partner 53 px above with the same Left,
            ' matched on b, supplies chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle16_6.Top - 53 = ctrl3.Top And triangle16_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after attempt 2. It still runs when trg2 stayed 0, in
            ' which case the tile was not moved by this attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The form for attempt 2 has row 1 as chiffre2g with chiffre1d, row 2 as chiffre3d
            ' with chiffre1g, and row 3 as chiffre4b with chiffre1h. The ordering rules per
            ' operation are the same as in the first form.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first; on a tie chiffre1d is written first.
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
                    mul = Int((2 * Rnd()) + 1)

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


                ' Row 2 exists only if the left partner was found; its operands are the partner's
                ' d number and this tile's left number.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row 3 uses the upper partner's b number against chiffre1h, exactly as in attempt
                ' 1.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Missing rows are blanked with "/" and their answer boxes disabled, as in the
                ' first form.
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

                ' The labels from nombrechiffre follow the same rule: rows 2 and 3 are labelled
                ' only when their partners exist.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) & " x"
                    calcul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) & " x"
                        calcul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) & " x"
                        calcul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when neither side dock worked. It places the tile 53 px below an
        ' anchor, where the anchor's b edge meets this tile's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'si la case du triangle est libre ET que triangle se trouve au-dessus du cadrillage
                            If ctrl.Enabled = False And triangle16_6.Top < socle1.Top - triangle1_1.Height Then

                                ' The key suffix "b" selects the anchor's lower edge, e.g.
                                ' "coul20_3b" for triangle20_3.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' The window is 10 px around ctrl.Top + 53 and ctrl.Left. An
                                ' anchor at Top 200, Left 100 accepts tile Tops 243 through 263
                                ' and Lefts 90 through 110.
                                If triangle16_6.Top - ctrl.Top - 53 <= 10 And triangle16_6.Top - ctrl.Top - 53 >= -10 And (triangle16_6.Left - ctrl.Left) <= 10 And (triangle16_6.Left - ctrl.Left) >= -10 Then
                                    ' Colors 3 and 4 accept a b-edge anchor; any other in-range
                                    ' color sends the tile home and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' chiffre2b is shown against chiffre1h in row 1. The tile
                                        ' is then fixed exactly at ctrl.Top + 53, so the side
                                        ' checks can use equality.
                                        chiffre2b = chiffreb
                                        triangle16_6.Top = ctrl.Top + 53
                                        triangle16_6.Left = ctrl.Left
                                        triangle16_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_6.Top = triangle16_1.Top
                                        triangle16_6.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The left partner is searched 30 px away at the same Top; its d edge with colors 2 or
            ' 4 supplies chiffre3d to pair with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle16_6.Left - 30 = ctrl2.Left And triangle16_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' In this attempt the third row comes from a right partner, not an upper one. A tile
            ' 30 px to the right is matched on its g key with colors 1 or 4, giving chiffre4g for
            ' chiffre1d, even though the flag is named trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    ' For a tile fixed at Left 100, this matches only a partner at
                                    ' Left 130 on the same Top.
                                    If triangle16_6.Left + 30 = ctrl3.Left And triangle16_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_6.Top = triangle16_1.Top
                                            triangle16_6.Left = triangle16_1.Left
                                            triangle16_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check is repeated after attempt 3 and undoes the drop just as it does
            ' after the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_6.Top = ctrl4.Top And triangle16_6.Left = ctrl4.Left And ctrl4.Name <> "triangle16_6" Then
                                    triangle16_6.Enabled = True
                                    triangle16_6.Top = triangle16_1.Top
                                    triangle16_6.Left = triangle16_1.Left
                                    triangle16_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The form for attempt 3 has row 1 as chiffre2b with chiffre1h, row 2 as chiffre3d
            ' with chiffre1g, and row 3 as chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first; on a tie chiffre1h is written first.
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
                    mul = Int((2 * Rnd()) + 1)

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


                ' Row 2 appears only when the left partner was found.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row 3 here uses the right partner's g number against this tile's right number
                ' chiffre1d.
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
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        ' The larger value goes first for division; on a tie chiffre1d leads.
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

                ' Missing rows are again blanked with "/" and their answer boxes disabled.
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

                ' When neither side partner exists, only row 1 remains and the total box is
                ' disabled.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Labels are written only for rows that were filled, using the same nombrechiffre
                ' text.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = CStr(nombrechiffre) & " x"
                    calcul3.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = CStr(nombrechiffre) & " x"
                        calcul3.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = CStr(nombrechiffre) & " x"
                        calcul3.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If

            End If
        End If

        ' No attempt docked, either because no anchor was within 10 px or because the tile was not
        ' above the socle1 line, so it returns to triangle16_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_6.Top = triangle16_1.Top
            triangle16_6.Left = triangle16_1.Left
        End If

        ' This point is reached only when no rejection exited earlier, so compteurtriangle counts
        ' successful docks. compteur shows the new total, e.g. a count of 4 becomes 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub
End Class
