' Handles the release of the draggable piece triangle14_4 on Panel1: a right click swaps it for
' triangle14_5, and any other button tries to snap it against a triangle that is already placed
' (disabled). Three anchor placements are tried in turn: to the right of a placed odd-numbered
' triangle, then to its left, then below it. Each edge match reads a colour code through
' couleur1/couleur_triangle/couleur and an edge number through chiffre/chiffrage/chiffred,
' chiffreg or chiffreb, all passed through shared fields. Once an anchor is found, the other two
' neighbouring slots are checked at exact offsets, and placed even-numbered triangles are checked
' for overlap. A colour mismatch or an overlap sends the piece back to triangle14_1's position; a
' successful placement opens a calculseul form with one arithmetic row per matching edge and
' increments compteurtriangle.
Partial Public Class jeua4
    ''' <summary>
    ''' Runs on every mouse release over the piece, so it re-checks placement from scratch each
    ''' time; all outcome flags and edge numbers are reset first, then overwritten by whichever
    ''' anchor case succeeds.
    ''' </summary>
    Private Sub triangle14_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_4.MouseUpEvent
        ' Button codes follow the VB6 convention: 1 is the left button and 2 the right. The right
        ' click swaps in triangle14_5 and leaves the handler, so the placement scans below do not
        ' run.
        If e.button = 2 Then
            ' triangle14_5 is not moved here, so it shows at whatever position it already has;
            ' BringToFront raises it above overlapping controls in Panel1's z-order.
            triangle14_4.Visible = False
            triangle14_5.Visible = True
            triangle14_5.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown; a middle-button release leaves it unchanged but
        ' still falls through to the placement scans.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they are cleared here so that
        ' results from an earlier drop cannot leak in. The digit is the anchor case (1 = right of
        ' a triangle, 2 = left of it, 3 = below it); g marks that the anchor was found, d and h
        ' mark the two further neighbours that matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own edge numbers: 6 on the edges read as g and d, and 9 on the edge read as
        ' h. Each is later paired with the facing edge number of a neighbour to build one
        ' calculation row.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 9

        ' Case 1 looks for an anchor among the 183 names triangle1_1 to triangle61_5, odd suffixes
        ' only (1, 3, 5). Each name is matched by a linear search of Panel1.Controls, so a name
        ' with no control is simply skipped.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b
                ' ctrl is not declared in this handler; For Each assigns each child control of
                ' Panel1 to it in turn.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed triangles (Enabled = False) can serve as anchors, and only
                        ' while the piece is dropped higher than socle1's top minus one triangle
                        ' height. A drop lower than that skips every anchor test in this scan.
                        If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so for
                            ' triangle14_3 couleur1 becomes "coul14_3d", which names that
                            ' triangle's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test on the next lines reads couleur, the value this call
                            ' leaves for the edge named in couleur1.
                            couleur_triangle()
                            ' Snap window: the piece's top must be within 10 pixels of the
                            ' anchor's top, and its left within 10 pixels of the anchor's left
                            ' plus 30. For example, an anchor at Left 200, Top 100 accepts a drop
                            ' at Left 235, Top 95, since 235 - 230 = 5 and 95 - 100 = -5.
                            If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left + 30) <= 10 And triangle14_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts colour codes 3 or 4; code 4 is accepted on
                                ' every edge type in this handler. Any other code rejects the drop
                                ' as soon as a close anchor is found.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1; chiffrage leaves
                                    ' the edge number in chiffred, which is then copied into
                                    ' chiffre2d for row 1 of the calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact grid position (anchor Left + 30,
                                    ' same Top). The later neighbour scans compare positions with
                                    ' strict equality, so they rely on this exact placement.
                                    triangle14_4.Top = ctrl.Top
                                    triangle14_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; from then on it fails
                                    ' the Enabled = True drag tests and can itself act as an
                                    ' anchor for other pieces.
                                    triangle14_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle14_1's
                                    ' position and the handler ends, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' With the anchor on the left, look for a placed triangle directly to the right (exactly
        ' Left + 30, same Top) whose g edge faces this piece.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix selects that neighbour's g edge; with triangle20_1,
                                ' for example, this is "coul20_1g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality, not the 10-pixel window, applies here because the
                                ' piece's position was just snapped to the grid.
                                If triangle14_4.Left + 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                    ' A g edge accepts colour codes 1 or 4; any other code undoes
                                    ' the placement, because a snapped piece must match every
                                    ' neighbour it touches.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg holds the neighbour's g edge number after
                                        ' chiffrage; it is kept as chiffre3g and paired with this
                                        ' piece's chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        ' Re-enabling lets the piece be dragged again, since the
                                        ' anchor step had disabled it; the Exit Sub skips the form
                                        ' and the counter.
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Then look for a placed triangle directly above, exactly 53 pixels higher at the same
        ' Left, whose b edge faces this piece.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 is the vertical step between rows. For example, a piece at
                                ' Top 153 matches a neighbour at Top 100 with the same Left.
                                If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then
                                    ' A b edge accepts colour codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is the neighbour's b edge number, paired with
                                        ' this piece's chiffre1h in row 3. Case 2 writes to this
                                        ' same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A bad upper neighbour cancels the whole placement, even
                                        ' if the left and right edges matched.
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        triangle14_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If
        ' Overlap check over even-suffix triangles (2, 4, 6): if a placed one sits at exactly this
        ' piece's position, the drop is refused. This runs after case 1 whether or not an anchor
        ' was found.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle14_4 itself, which is in this same
                            ' even-suffix range and, once disabled, would always match its own
                            ' position.
                            If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then
                                ' Enabled is set before and after the move, so the piece ends up
                                ' draggable either way.
                                triangle14_4.Enabled = True
                                triangle14_4.Top = triangle14_1.Top
                                triangle14_4.Left = triangle14_1.Left
                                triangle14_4.Enabled = True
                                ' This exit comes before the calculseul form is created, so an
                                ' overlapping drop never opens a calculation window even though
                                ' trg1 was already set.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A form opens only when case 1 found an anchor; rows 2 and 3 are filled only for the
        ' neighbours that matched (trd1, trh1).
        If trg1 = 1 Then
            ' A new calculseul instance is created on every successful drop, so several
            ' calculation windows can be open at once.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the sign shared by all rows: 1 is "+", 2 is "-", 3 is "x", 4 is
            ' ":". Any other value leaves the operands and signs untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                ' For subtraction, whichever operand compares greater goes first. For example,
                ' chiffre2d = 3 and chiffre1g = 6 gives 6 - 3.
                If operation = 2 Then
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else : calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int
                        ' yields 1 or 2. A coin flip decides the operand order, since the product
                        ' does not depend on it.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else : calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        ' Division also puts whichever operand compares greater first, the same
                        ' rule as subtraction.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else : calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"

                        End If

                    End If
                End If
            End If

            ' Row 2 pairs the right neighbour's g edge with this piece's d edge and uses the same
            ' operand rules as row 1.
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
                        Else : calculseul1.chiffre3.Text = chiffre1d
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
                            Else : calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else : calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' Row 3 pairs the upper neighbour's b edge with this piece's h edge, following the
            ' same operation rules.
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
                        Else : calculseul1.chiffre5.Text = chiffre1h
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
                            Else : calculseul1.chiffre5.Text = chiffre1h
                                calculseul1.chiffre6.Text = chiffre4b
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calculseul1.chiffre5.Text = chiffre4b
                                    calculseul1.chiffre6.Text = chiffre1h
                                Else : calculseul1.chiffre5.Text = chiffre1h
                                    calculseul1.chiffre6.Text = chiffre4b
                                End If
                                calculseul1.signe3.Text = ":"
                            End If

                        End If
                    End If
                End If
            End If

            ' With no right neighbour, row 2 is shown as "/" and its result box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' The same for row 3 when there is no upper neighbour.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing; with at least one of
            ' them it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of the filled rows gets a multiplier
            ' prefix built from nombrechiffre, for example "3 x" if nombrechiffre is 3. Labels of
            ' missing rows are left as they are.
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

        ' Case 2 is tried only if case 1 found no anchor: the piece snaps to the left of a placed
        ' odd-suffix triangle.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies as in case 1.
                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is now to the right, so its g edge faces this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on the anchor's Left minus 30. For
                                ' example, an anchor at Left 200, Top 100 accepts a drop at Left
                                ' 165, Top 108 (165 - 170 = -5, 108 - 100 = 8).
                                If triangle14_4.Top - ctrl.Top <= 10 And triangle14_4.Top - ctrl.Top >= -10 And triangle14_4.Left - (ctrl.Left - 30) <= 10 And triangle14_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge accepts colour codes 1 or 4, as in case 1's
                                    ' right-neighbour test.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is paired with this piece's chiffre1d in row 1
                                        ' of the form.
                                        chiffre2g = chiffreg
                                        triangle14_4.Top = ctrl.Top
                                        ' Snapping to exactly Left - 30 lets the following scans
                                        ' use exact equality.
                                        triangle14_4.Left = ctrl.Left - 30
                                        triangle14_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case; nothing else in this
                                        ' handler sets or reads it.
                                        gauche = 1
                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' With the anchor on the right, look for a placed triangle exactly 30 pixels to the
            ' left, whose d edge faces this piece.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match at Left - 30 and the same Top, which relies on
                                    ' the snap above.
                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                        ' A d edge accepts colour codes 3 or 4; anything else
                                        ' undoes the placement and ends the handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper neighbour test is the same as in case 1 (Top - 53, same Left, b edge).
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' For example, a piece snapped to Top 153 matches a placed
                                    ' triangle at Top 100 with the same Left.
                                    If triangle14_4.Top - 53 = ctrl3.Top And triangle14_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated at the position this case may have snapped to. Without
            ' it, a snap onto a slot already held by an even-suffix triangle would go through.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Exact position equality again; the self-exclusion by name keeps
                                ' the disabled piece from matching itself.
                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then
                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the form for case 2 with the same row and sign rules as case 1, but pairs g
            ' edges of neighbours with this piece's d edge and the reverse.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                ' Row 1: anchor's g edge (chiffre2g) with this piece's d edge (chiffre1d).
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Whichever operand compares greater goes first, so with chiffre2g = 8 and
                        ' chiffre1d = 6 the row reads 8 - 6.
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else : calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same coin flip as case 1: mul is 1 or 2 and only swaps the displayed
                            ' operand order.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else : calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else : calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If

                ' Row 2: left neighbour's d edge (chiffre3d) with this piece's g edge (chiffre1g).
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else : calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else : calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else : calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3 uses the upper neighbour exactly as in case 1: chiffre4b against
                ' chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul2.chiffre5.Text = chiffre4b
                                calculseul2.chiffre6.Text = chiffre1h
                            Else : calculseul2.chiffre5.Text = chiffre1h
                                calculseul2.chiffre6.Text = chiffre4b
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4b
                                    calculseul2.chiffre6.Text = chiffre1h
                                Else : calculseul2.chiffre5.Text = chiffre1h
                                    calculseul2.chiffre6.Text = chiffre4b
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calculseul2.chiffre5.Text = chiffre4b
                                        calculseul2.chiffre6.Text = chiffre1h
                                    Else : calculseul2.chiffre5.Text = chiffre1h
                                        calculseul2.chiffre6.Text = chiffre4b
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If
                ' Rows without a matched neighbour are blanked with "/" and disabled, as for case
                ' 1.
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
                ' Multiplier labels go only on rows that have operands.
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

        ' Case 3 runs only if neither side anchor matched: the piece snaps directly below a placed
        ' odd-suffix triangle.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 applies here as well.
                            If ctrl.Enabled = False And triangle14_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is above, so its b edge faces this piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The piece must sit about 53 pixels below the anchor, within 10
                                ' pixels vertically and horizontally. For example, an anchor at
                                ' Top 100, Left 200 accepts a drop at Top 160, Left 195 (160 - 100
                                ' - 53 = 7, 195 - 200 = -5).
                                If triangle14_4.Top - ctrl.Top - 53 <= 10 And triangle14_4.Top - ctrl.Top - 53 >= -10 And triangle14_4.Left - ctrl.Left <= 10 And triangle14_4.Left - ctrl.Left >= -10 Then
                                    ' A b edge accepts colour codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with this piece's h edge (chiffre1h)
                                        ' in row 1.
                                        chiffre2b = chiffreb
                                        ' Snapping to exactly Top + 53 lets the side scans below
                                        ' use exact equality.
                                        triangle14_4.Top = ctrl.Top + 53
                                        triangle14_4.Left = ctrl.Left
                                        triangle14_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle14_4.Top = triangle14_1.Top
                                        triangle14_4.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' With the anchor above, look for a placed triangle exactly 30 pixels to the left,
            ' whose d edge faces this piece.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match at Left - 30 and the same Top.
                                    If triangle14_4.Left - 30 = ctrl2.Left And triangle14_4.Top = ctrl2.Top Then
                                        ' A d edge accepts colour codes 3 or 4; any other code
                                        ' undoes the placement.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2, the
                                            ' same pairing as case 2's row 2.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then look for a placed triangle exactly 30 pixels to the right, whose g edge faces
            ' this piece.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact match at Left + 30 and the same Top.
                                    If triangle14_4.Left + 30 = ctrl3.Left And triangle14_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is paired with this piece's chiffre1d in
                                            ' row 3. Only this case fills row 3 from a side
                                            ' neighbour rather than from above.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle14_4.Top = triangle14_1.Top
                                            triangle14_4.Left = triangle14_1.Left
                                            triangle14_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated at the position case 3 may have snapped to.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Exact position match against a placed even-suffix triangle other
                                ' than this piece itself sends the piece home.
                                If triangle14_4.Top = ctrl4.Top And triangle14_4.Left = ctrl4.Left And ctrl4.Name <> "triangle14_4" Then
                                    triangle14_4.Enabled = True
                                    triangle14_4.Top = triangle14_1.Top
                                    triangle14_4.Left = triangle14_1.Left
                                    triangle14_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Builds the form for case 3: row 1 is the vertical pairing, rows 2 and 3 are the left
            ' and right neighbours.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    ' Row 1: anchor's b edge (chiffre2b) with this piece's h edge (chiffre1h).
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul3.chiffre1.Text = chiffre2b
                            calculseul3.chiffre2.Text = chiffre1h
                        Else : calculseul3.chiffre1.Text = chiffre1h
                            calculseul3.chiffre2.Text = chiffre2b
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2b
                                calculseul3.chiffre2.Text = chiffre1h
                            Else : calculseul3.chiffre1.Text = chiffre1h
                                calculseul3.chiffre2.Text = chiffre2b
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul3.chiffre1.Text = chiffre2b
                                    calculseul3.chiffre2.Text = chiffre1h
                                Else : calculseul3.chiffre1.Text = chiffre1h
                                    calculseul3.chiffre2.Text = chiffre2b
                                End If
                                calculseul3.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        ' Row 2: left neighbour's d edge (chiffre3d) with this piece's g edge
                        ' (chiffre1g), under the same operation rules.
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else : calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else : calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else : calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If

                ' Row 3: right neighbour's g edge (chiffre4g) with this piece's d edge
                ' (chiffre1d).
                If trh3 = 1 Then

                    If operation = 1 Then
                        ' For addition the neighbour's number is always written first, with no
                        ' ordering test.
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculseul3.chiffre5.Text = chiffre4g
                                calculseul3.chiffre6.Text = chiffre1d
                            Else : calculseul3.chiffre5.Text = chiffre1d
                                calculseul3.chiffre6.Text = chiffre4g
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4g
                                    calculseul3.chiffre6.Text = chiffre1d
                                Else : calculseul3.chiffre5.Text = chiffre1d
                                    calculseul3.chiffre6.Text = chiffre4g
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calculseul3.chiffre5.Text = chiffre4g
                                        calculseul3.chiffre6.Text = chiffre1d
                                    Else : calculseul3.chiffre5.Text = chiffre1d
                                        calculseul3.chiffre6.Text = chiffre4g
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If

                            End If
                        End If
                    End If
                End If
                ' Rows without a matched neighbour are blanked with "/" and disabled, and the
                ' total is disabled only when both are missing.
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

        ' No anchor in any of the three cases means no snap happened, so the piece returns to
        ' triangle14_1's position. Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_4.Top = triangle14_1.Top
            triangle14_4.Left = triangle14_1.Left
        End If
        ' The counter rises once per successful placement, whichever case succeeded. Refused drops
        ' ended the handler earlier with Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The count is shown through compteur's Text.
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
