' Handles the release of a draggable tile named triangle19_4 on Panel1. A right-button release
' swaps it for triangle19_5, and any other release tries to attach it to tiles already placed on
' the board. Three placement attempts run in a fixed order, and each looks for a disabled
' odd-suffixed tile at a set offset. The attempts share state through the fields couleur1,
' couleur, chiffre and the chiffre* results, checking side codes with couleur_triangle and reading
' side values with chiffrage. After a snap, more neighbours are tested at exact offsets, and an
' even-suffixed tile already on the spot sends the tile back to triangle19_1's position. A
' successful placement opens a calculseul form with one to three operand pairs for the current
' operation, and compteurtriangle goes up by one.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle19_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle19_4.MouseUpEvent
        ' Button 2 (right) swaps in triangle19_5 in front of this tile. The handler exits, so the
        ' drop logic below does not run for triangle19_4.
        If e.button = 2 Then
            triangle19_4.Visible = False
            triangle19_5.Visible = True
            triangle19_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag. Any other button except the right one
        ' still reaches the placement logic, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags live outside this handler, so they are zeroed on every drop. A trg1 = 1
        ' left over from an earlier drop would skip the second and third attempts and open a form
        ' for a tile that was never placed. Each attempt sets its own trg flag when it snaps, and
        ' its trd and trh flags when it finds the second and third neighbours.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three values are fixed here. Each one is paired with a value read from a
        ' matched neighbour when the calculseul rows are filled; for example, chiffre1g = 2 goes
        ' with chiffre2d in the first attempt's first row.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 2
        ' The form is created only inside an attempt that snapped the tile, so calculseul1 stays
        ' Nothing on every path that ends without a placement.
        Dim calculseul1 As calculseul
        ' First attempt: scan the names triangle1_1 through triangle61_5 with odd suffixes 1, 3
        ' and 5. That is 61 × 3 = 183 names, each compared against every control in Panel1, so the
        ' cost grows with the number of controls on the panel.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2

                ' Controls are found by building their names, so a control takes part only if its
                ' Name follows the triangleN_M pattern exactly.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a tile already on the board, because this
                        ' handler disables triangle19_4 itself when it snaps. The second test
                        ' allows a snap only when the tile's Top is above socle1.Top minus one
                        ' tile height, so drops onto or near socle1 never attach.
                        If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight characters of "triangle" and
                            ' keeps the suffix. The length 12 is longer than any suffix, so
                            ' "triangle19_3" gives "coul19_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before couleur_triangle is called, and the test
                            ' that follows reads the shared field couleur, so these lines must
                            ' stay in this order.
                            couleur_triangle()
                            ' The drop is accepted if it lies within 10 pixels of the spot 30
                            ' pixels right of ctrl at the same height. With ctrl at Top 100, Left
                            ' 200, a drop at Top 105, Left 236 differs by 5 and 6 from (100, 230)
                            ' and snaps to Top 100, Left 230.
                            If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left + 30) <= 10 And triangle19_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are accepted for the "d" side. Across this
                                ' handler, code 4 is accepted by every side test, while 1, 2 and 3
                                ' each pass only the test for the letter b, g or d respectively.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is set, and the value is
                                    ' then read from chiffred, so the assignment must come first.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly with ctrl because the neighbour
                                    ' tests below use exact equality, not a tolerance. Disabling
                                    ' it marks it as placed for later scans of Panel1.
                                    triangle19_4.Top = ctrl.Top
                                    triangle19_4.Left = ctrl.Left + 30
                                    triangle19_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A neighbour in range with the wrong code sends the tile back
                                    ' to triangle19_1's position and ends the handler, so no later
                                    ' attempt, form or counter change follows.
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour: once the tile has snapped, a placed odd-suffixed tile exactly 30
        ' pixels to its right at the same Top gives its "g" value to row 2. Exact equality works
        ' here because the tile's position was just copied from ctrl.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, after snapping at Top 100, Left 230, the tile
                                ' tested is one at Top 100, Left 260.
                                If triangle19_4.Left + 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' This rejection comes after the tile was disabled by the
                                        ' snap, so Enabled is set back to True before the handler
                                        ' exits.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If
        ' Third neighbour: a placed tile exactly 53 pixels above at the same Left gives its "b"
        ' value to row 3. Throughout this handler, 53 is the vertical step between rows and 30 is
        ' the horizontal one.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with the tile at Top 100, Left 230, the tile tested
                                ' sits at Top 47, Left 230.
                                If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' The same return-home path as the second-neighbour
                                        ' rejection. It discards any value already read from the
                                        ' right-hand neighbour, because no form is shown.
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        triangle19_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over the even-suffixed names (suffixes 2, 4 and 6): if another placed
        ' tile already sits at exactly this Top and Left, the placement is undone. It runs whether
        ' or not the first attempt snapped, but an unsnapped tile matches only if it landed on
        ' exactly the same coordinates.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle19_4 from matching itself. It is among
                            ' the even names scanned and is disabled after a snap.
                            If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                ' Enabled ends up True either way, freeing the tile again, and the
                                ' handler exits before any form is shown or the counter changes.
                                triangle19_4.Enabled = True
                                triangle19_4.Top = triangle19_1.Top
                                triangle19_4.Left = triangle19_1.Left
                                triangle19_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Form filling for the first attempt. Row 1 is always filled, and rows 2 and 3 only when
        ' their neighbour flags were set.
        If trg1 = 1 Then

            ' A new calculseul form opens on every successful placement. Forms opened by earlier
            ' drops are not closed here.
            calculseul1 = New calculseul()
            calculseul1.Show()
            ' operation selects the sign. 1 writes the neighbour's value first with "+"; 2 and 4
            ' put first the operand that compares greater with >; 3 picks the order at random. Any
            ' other value leaves row 1's operands and sign as the new form set them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For example, chiffre2d = 7 and chiffre1g = 2 gives "7 - 2". If chiffre2d
                    ' were 1 the row would read "2 - 1", so the difference shown is not negative
                    ' when both hold numbers.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds the generator from the system timer. Rnd lies in [0,
                        ' 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2; for example,
                        ' Rnd = 0.7 gives 2.4 and mul = 2, which swaps the operands.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same greater-first rule as subtraction, so 3 and 9
                            ' produce "9 : 3".
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the value read from the tile at Left + 30 with chiffre1d, using the same
            ' four operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 pairs the value read from the tile 53 pixels above with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h

                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul1.chiffre5.Text = chiffre4b
                            calculseul1.chiffre6.Text = chiffre1h
                        Else
                            calculseul1.chiffre5.Text = chiffre1h
                            calculseul1.chiffre6.Text = chiffre4b
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result control, and
            ' that control is disabled.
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
            ' The total is usable only when row 2 or row 3 is present. With row 1 alone it shows
            ' "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two m labels show nombrechiffre
            ' followed by " x", so nombrechiffre = 3 gives "3 x". The m labels of rows marked "/"
            ' are left unchanged.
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


        ' Second attempt, tried only when the first did not snap. The tile is matched to the left
        ' of a placed tile: within 10 pixels of ctrl.Left - 30 at ctrl's height, and ctrl's "g"
        ' code must be 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with ctrl at Top 100, Left 200, a drop at Top 95,
                                ' Left 178 differs by -5 and 8 from (100, 170) and snaps to Top
                                ' 100, Left 170.
                                If triangle19_4.Top - ctrl.Top <= 10 And triangle19_4.Top - ctrl.Top >= -10 And triangle19_4.Left - (ctrl.Left - 30) <= 10 And triangle19_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle19_4.Top = ctrl.Top
                                        triangle19_4.Left = ctrl.Left - 30
                                        triangle19_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and nothing in
                                        ' this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile snapped, a placed tile exactly 30 pixels to its left gives a "d" value
            ' to row 2, and the tile 53 pixels above gives a "b" value to row 3.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The side checked here is the opposite of the first
                                    ' attempt's. ctrl sits at the tile's Left + 30, so the further
                                    ' neighbour is looked for at Left - 30.
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' chiffre4b is also written by the first attempt's
                                    ' third-neighbour step. Only one attempt can snap per drop, so
                                    ' the value read here is the one row 3 uses below.
                                    If triangle19_4.Top - 53 = ctrl3.Top And triangle19_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy scan is repeated here because the earlier scan checked the tile's
            ' position before this attempt moved it.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Matching on exact coordinates only works because the snap above
                                ' copied ctrl's position minus 30 exactly.
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Row 1 pairs the value read from ctrl's "g" side with chiffre1d. Row 2 pairs the
            ' value from the tile at Left - 30 with chiffre1g, and row 3 pairs the value from
            ' above with chiffre1h.
            If trg2 = 1 Then
                calculseul1 = New calculseul()
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, operation 2 with chiffre2g = 4 and chiffre1d = 9 writes "9
                        ' - 4", since 4 > 9 is false.
                        If chiffre2g > chiffre1d Then
                            calculseul1.chiffre1.Text = chiffre2g
                            calculseul1.chiffre2.Text = chiffre1d
                        Else
                            calculseul1.chiffre1.Text = chiffre1d
                            calculseul1.chiffre2.Text = chiffre2g
                        End If
                        calculseul1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Each row draws its own mul, so with operation 3 the three rows of
                            ' one form may be ordered differently.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2g
                                calculseul1.chiffre2.Text = chiffre1d
                            Else
                                calculseul1.chiffre1.Text = chiffre1d
                                calculseul1.chiffre2.Text = chiffre2g
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul1.chiffre1.Text = chiffre2g
                                    calculseul1.chiffre2.Text = chiffre1d
                                Else
                                    calculseul1.chiffre1.Text = chiffre1d
                                    calculseul1.chiffre2.Text = chiffre2g
                                End If
                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul1.chiffre5.Text = chiffre4b
                                calculseul1.chiffre6.Text = chiffre1h
                            Else
                                calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h

                                Else
                                    calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' The same "/" rules as the first attempt, but keyed on this attempt's flags trd2
                ' and trh2.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False

                End If
                ' The m labels follow the same rule as the first attempt; m1 and m2 are set
                ' whenever this attempt snapped.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, tried only when neither side attempt snapped. The tile is matched under a
        ' placed tile: Top within 10 pixels of ctrl.Top + 53, Left within 10 of ctrl.Left, and
        ' ctrl's "b" code must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle19_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with ctrl at Top 100, Left 200, a drop at Top 160,
                                ' Left 195 gives 160 - 100 - 53 = 7 and -5, both in range, and
                                ' snaps to Top 153, Left 200.
                                If triangle19_4.Top - ctrl.Top - 53 <= 10 And triangle19_4.Top - ctrl.Top - 53 >= -10 And triangle19_4.Left - ctrl.Left <= 10 And triangle19_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle19_4.Top = ctrl.Top + 53
                                        triangle19_4.Left = ctrl.Left
                                        triangle19_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle19_4.Top = triangle19_1.Top
                                        triangle19_4.Left = triangle19_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The further neighbours here are the placed tiles exactly 30 pixels to the left ("d"
            ' code 3 or 4, row 2) and 30 pixels to the right ("g" code 2 or 4, row 3). The
            ' position above is not tested because ctrl occupies it.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle19_4.Left - 30 = ctrl2.Left And triangle19_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle19_4.Left + 30 = ctrl3.Left And triangle19_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' The right-hand neighbour's value goes into
                                            ' chiffre4g, which row 3 pairs with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle19_4.Top = triangle19_1.Top
                                            triangle19_4.Left = triangle19_1.Left
                                            triangle19_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Occupancy is checked again after this snap, because the first scan ran at the tile's
            ' old position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' When it matches, this undoes the snap made just above, so no
                                ' form opens and the counter is not changed.
                                If triangle19_4.Top = ctrl4.Top And triangle19_4.Left = ctrl4.Left And ctrl4.Name <> "triangle19_4" Then
                                    triangle19_4.Enabled = True
                                    triangle19_4.Top = triangle19_1.Top
                                    triangle19_4.Left = triangle19_1.Left
                                    triangle19_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Row 1 pairs the value from the tile above with chiffre1h. Rows 2 and 3 use chiffre1g
            ' and chiffre1d against the left and right neighbours.
            If trg3 = 1 Then
                calculseul1 = New calculseul()
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul1.chiffre1.Text = chiffre2b
                            calculseul1.chiffre2.Text = chiffre1h
                        Else
                            calculseul1.chiffre1.Text = chiffre1h
                            calculseul1.chiffre2.Text = chiffre2b
                        End If
                        calculseul1.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same 1-or-2 draw as the other rows: mul = 1 keeps the neighbour's
                            ' value first.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2b
                                calculseul1.chiffre2.Text = chiffre1h
                            Else
                                calculseul1.chiffre1.Text = chiffre1h
                                calculseul1.chiffre2.Text = chiffre2b
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul1.chiffre1.Text = chiffre2b
                                    calculseul1.chiffre2.Text = chiffre1h
                                Else
                                    calculseul1.chiffre1.Text = chiffre1h
                                    calculseul1.chiffre2.Text = chiffre2b
                                End If
                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Unlike the other attempts, row 3 here pairs a left-side neighbour code
                        ' with chiffre1d instead of chiffre4b with chiffre1h.
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul1.chiffre5.Text = chiffre4g
                                calculseul1.chiffre6.Text = chiffre1d
                            Else
                                calculseul1.chiffre5.Text = chiffre1d
                                calculseul1.chiffre6.Text = chiffre4g
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4g
                                    calculseul1.chiffre6.Text = chiffre1d
                                Else
                                    calculseul1.chiffre5.Text = chiffre1d
                                    calculseul1.chiffre6.Text = chiffre4g
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul1.chiffre5.Text = chiffre4g
                                        calculseul1.chiffre6.Text = chiffre1d
                                    Else
                                        calculseul1.chiffre5.Text = chiffre1d
                                        calculseul1.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The "/" and disabling rules again, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False

                End If
                ' Only rows actually filled by this attempt get their m labels set; the labels of
                ' rows marked "/" keep their defaults.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the tile goes back to triangle19_1's position. Enabled is not
        ' touched, since no attempt cleared it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle19_4.Top = triangle19_1.Top
            triangle19_4.Left = triangle19_1.Left
        End If

        'compteur

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter counts successful placements only. Rejected drops exit earlier, and
            ' unsnapped drops leave every trg flag at 0. compteur shows the new count through an
            ' implicit conversion to its Text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
