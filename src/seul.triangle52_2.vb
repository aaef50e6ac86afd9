' Handles the end of a drag of the triangle52_2 piece on the form seul. A right-button release
' swaps the piece for triangle52_3. Any other release tries to snap the piece against a piece
' already placed in Panel1. Three snap attempts run in a fixed order: to the right of an anchor,
' to its left, then below it. A later attempt runs only when the earlier ones did not snap. Each
' accepted anchor is followed by exact-position checks for up to two more neighbours and by a
' check that no placed even-suffixed piece sits on the same spot. Edge values pass through the
' shared variables couleur1, couleur, chiffre and chiffred/chiffreg/chiffreb around calls to
' couleur_triangle and chiffrage. A successful drop opens a new calculseul window holding one to
' three operand pairs for the current operation and bumps the drop counter. A colour mismatch or
' an overlap sends the piece back to triangle52_1's coordinates.
Partial Public Class seul
    Inherits Form

    Private Sub triangle52_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_2.MouseUpEvent
        ' Right button hides this control and brings triangle52_3 to the front instead. The
        ' right-button test returns, so the placement scans below do not run for the right button.
        If e.button = 2 Then
            triangle52_2.Visible = False
            triangle52_3.Visible = True
            triangle52_3.BringToFront()
            Exit Sub
        End If

        ' Only button value 1 clears the drag flag. Any other non-right value still runs all the
        ' placement logic below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg flags record which of the three snap attempts anchored the piece. The trd and
        ' trh flags record whether the second and third neighbour of that attempt were found. All
        ' are cleared on every drop, so the tests below only see what this call sets.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge values: g for its left edge, d for its right edge and h
        ' for its top edge. Each one is paired in the calculation window with the value read from
        ' the neighbour touching that edge.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1h = 2

        ' Attempt 1 checks whether the piece was dropped just to the right of a placed
        ' odd-suffixed piece. It builds the names triangle1_1 through triangle61_5, with suffixes
        ' 1, 3 and 5 only. For each name it walks the whole Panel1.Controls collection, which
        ' gives 183 full scans.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed, because this handler also
                        ' disables its own piece when it snaps. The second condition accepts drops
                        ' only above a line one triangle1_1 height over socle1. If socle1.Top were
                        ' 500 and triangle1_1.Height 53, the piece's Top would have to be below
                        ' 447.
                        If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is eight characters long, so Mid from character 9 returns
                            ' the "a_b" part of the name. "triangle12_3" gives "12_3", so couleur1
                            ' becomes "coul12_3d", which selects that piece's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every disabled odd-suffixed piece
                            ' before the distance test. The couleur value tested below is
                            ' therefore the one produced right after couleur1 was set for this
                            ' same ctrl.
                            couleur_triangle()
                            ' The snap window is 10 pixels either way around the spot 30 pixels
                            ' right of ctrl at the same Top. With ctrl at Left 200 and Top 100, a
                            ' piece at Left 236 and Top 95 gives dx = 236 - 230 = 6 and dy = -5,
                            ' so it snaps to (230, 100).
                            If (triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10) And (((triangle52_2.Left) - (ctrl.Left + 30)) <= 10 And ((triangle52_2.Left) - (ctrl.Left + 30)) >= -10) Then

                                ' Only couleur 1 or 4 is accepted on a d edge. Any other value
                                ' returns the piece and leaves the handler, so a near miss onto a
                                ' wrong edge cancels the drop instead of falling through to
                                ' attempts 2 and 3.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the same d edge, and
                                    ' the value is then read from chiffred. That value becomes the
                                    ' left operand partner of chiffre1g in row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes exact coordinates derived from the anchor.
                                    ' The neighbour checks that follow compare positions with
                                    ' strict equality, so this alignment is what lets them match.
                                    triangle52_2.Top = ctrl.Top
                                    triangle52_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test the scans apply to other pieces.
                                    triangle52_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The piece is sent back onto triangle52_1's coordinates.
                                    ' Nothing is disabled at this point for the current ctrl, so
                                    ' the piece is not re-enabled here.
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for attempt 1: a placed odd-suffixed piece exactly 30 pixels to the
        ' right of the snapped piece at the same Top. Its g edge faces this piece's right edge.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The match is exact, not within the 10-pixel window, so only a
                                ' neighbour sitting exactly on the snapped grid counts.
                                If triangle52_2.Left + 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                    ' g edges accept couleur 3 or 4, while d edges accept 1 or 4,
                                    ' so only 4 fits both sides.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg from this neighbour is paired with chiffre1d in
                                        ' row 2 of the calculation.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so a rejection here
                                        ' must re-enable it as well as move it back. Otherwise it
                                        ' could no longer be dragged.
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third neighbour for attempt 1: a placed odd-suffixed piece exactly 53 pixels above at
        ' the same Left. Its b edge faces this piece's top edge.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with the piece at Top 153 and Left 230, only a
                                ' piece at Top 100 and Left 230 matches.
                                If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                    ' A b edge accepts any couleur from 1 to 4. Any other value
                                    ' rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb from this neighbour is paired with chiffre1h in
                                        ' row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check against the even-suffixed pieces 2, 4 and 6, the same family as this
        ' piece. It runs even when attempt 1 did not snap. A placed piece at exactly the same Top
        ' and Left makes the drop invalid.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle52_2 is itself even-suffixed and is disabled once snapped,
                            ' so without the name exclusion it would always collide with itself.
                            If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                ' Rejecting here undoes the snap and exits before any calculation
                                ' window opens or the counter moves.
                                triangle52_2.Enabled = True
                                triangle52_2.Top = triangle52_1.Top
                                triangle52_2.Left = triangle52_1.Left
                                triangle52_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the calculation window for a drop anchored by attempt 1. Row 1 always holds the
        ' anchor pair, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            ' A new calculseul window is created and shown on every successful drop.
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" only on a successful drop, never on a
            ' rejection.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". With any other value, row
            ' 1's operands and sign are left as the new form has them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. With chiffre2d = 7 and chiffre1g = 6
                ' the row reads 7 - 6. Equal values take the Else branch, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The multiplication operand order is random. Rnd returns a value in [0, 1), so 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. Rnd = 0.73 gives 2.46, so mul =
                ' 2 and chiffre1g is shown first.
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
                ' Division also puts the larger value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 pairs the right neighbour's g value with this piece's right value chiffre1d.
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
            ' Row 3 pairs the upper neighbour's b value with this piece's top value chiffre1h.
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
            ' A missing neighbour leaves its row showing "/" and disables that row's result box,
            ' so only rows that exist can be answered.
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
            ' The total box is disabled only when both optional rows are missing. With one of them
            ' present, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets the nombrechiffre multiplier
            ' prefix. Row 1 is always labelled, and rows 2 and 3 only when their neighbour was
            ' found.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 did not snap. It mirrors attempt 1, with the piece
        ' dropped just to the left of a placed odd-suffixed anchor.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's g edge faces this piece's right edge, so the
                                ' colour rule for g edges (3 or 4) applies.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of ctrl. With ctrl at Left 300, the
                                ' target Left is 270, and a piece at 262 gives -8, which is inside
                                ' the window.
                                If (triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10) And (((triangle52_2.Left) - (ctrl.Left - 30)) <= 10 And ((triangle52_2.Left) - (ctrl.Left - 30)) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg from the anchor is paired with chiffre1d in row
                                        ' 1 of this attempt.
                                        chiffre2g = chiffreg
                                        triangle52_2.Top = ctrl.Top
                                        triangle52_2.Left = ctrl.Left - 30
                                        triangle52_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for attempt 2: a placed piece exactly 30 pixels to the left. Its d
            ' edge faces this piece's left edge, and its value is later paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Third neighbour for attempt 2: a piece exactly 53 pixels above. It reuses chiffre4b,
            ' which is safe because only one attempt can snap per call.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same even-suffix overlap check as in attempt 1. It runs inside the attempt 2
            ' branch, so it runs whenever attempt 1 did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For attempt 2 the rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. The same sign and ordering rules apply as for attempt 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If
                ' Row 2 exists only when the left neighbour was found exactly 30 pixels to the
                ' left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 exists only when the upper neighbour was found exactly 53 pixels above.
                If trh2 = 1 Then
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
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Attempt 3 runs only when neither side attempt snapped. The piece is accepted directly
        ' below a placed odd-suffixed anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor's b edge faces this piece's top edge, so any couleur
                                ' from 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below ctrl at the same Left. With ctrl
                                ' at Top 100 and Left 200, a piece at Top 160 and Left 205 gives
                                ' dy = 160 - 100 - 53 = 7 and dx = 5, so it snaps to (200, 153).
                                If (triangle52_2.Top - ctrl.Top - 53 <= 10 And triangle52_2.Top - ctrl.Top - 53 >= -10) And (((triangle52_2.Left) - (ctrl.Left)) <= 10 And ((triangle52_2.Left) - (ctrl.Left)) >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb from the anchor is paired with chiffre1h in row
                                        ' 1 of this attempt.
                                        chiffre2b = chiffreb
                                        triangle52_2.Top = ctrl.Top + 53
                                        triangle52_2.Left = ctrl.Left
                                        triangle52_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for attempt 3: a piece exactly 30 pixels to the left, whose d edge
            ' faces this piece's left edge.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Third neighbour for attempt 3 is on the right instead of above, since the anchor
            ' already occupies the space above. Its g value goes into chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_2.Left + 30 = ctrl3.Left And triangle52_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same even-suffix overlap check, applied after the attempt 3 scans.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For attempt 3 the rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here uses the right neighbour, pairing chiffre4g with this piece's right
                ' value chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The missing-row handling is the same as in the other attempts: "/" placeholders,
                ' a disabled result box, and a disabled total only when both optional rows are
                ' absent.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt found an anchor within its 10-pixel window, so the piece goes back to
        ' triangle52_1's coordinates. Its Enabled state is not changed, since nothing disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_2.Top = triangle52_1.Top
            triangle52_2.Left = triangle52_1.Left
        End If
        ' The counter counts successful drops only. Every rejection path above leaves the handler
        ' before reaching this point, so only accepted snaps are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
