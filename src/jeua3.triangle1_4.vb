' Handles the release of the triangle1_4 piece on the Panel1 board. It tries to snap the piece
' beside or below a piece that is already placed. When the piece snaps, it opens a calculseul
' window holding one to three calculations built from the numbers on the edges that touch. Pieces
' named triangle<row>_<n> count as placed when Enabled is False, and this piece carries the fixed
' numbers 6, 5 and 3 on its g, d and h edges. Three placements are tried in a fixed order (right
' of a piece, left of it, then below it), and each is followed by exact-offset checks of the other
' neighbours, 30 px sideways and 53 px vertically. Edge colours and numbers come back through the
' shared fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreb, so each input field is
' set just before its call and each result is read at once.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle1_4. Apart from the right-button swap, it rebuilds
    ''' all of its snap state from scratch on each call. It either snaps and locks the piece, sends
    ''' it back to triangle1_1's position, or leaves it where it is when an early exit happens
    ''' before any move. It finishes by opening a calculation window and bumping the counter only
    ''' for a successful snap.
    ''' </summary>
    Private Sub triangle1_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_4.MouseUpEvent
        ' Right button (2) swaps this piece for triangle1_5 and brings that one to the front. The
        ' rest of the handler does not run on triangle1_4 after the swap.
        If e.button = 2 Then
            triangle1_4.Visible = False
            triangle1_5.Visible = True
            triangle1_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any other non-right button leaves
        ' that flag as it was but still runs the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trgN records that placement N snapped (1 = right of a piece, 2 = left, 3 = below), and
        ' trdN/trhN record that that placement's second and third neighbour matched. None of the
        ' nine is declared in this method, so they keep the previous drop's values unless reset
        ' here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this piece's own edges: g = 6, d = 5, h = 3. Each calculation row pairs
        ' one of them with the number on the neighbour edge that touches it.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1h = 3

        ' Placement 1: find a placed piece with an odd suffix (_1, _3 or _5) in rows 1 to 61 that
        ' this piece can sit directly to the right of. Each generated name is looked up by
        ' scanning all of Panel1.Controls, so names with no matching control are simply passed
        ' over.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) are candidates, and only while this
                        ' piece's Top is higher than socle1.Top by more than one piece height
                        ' (triangle1_1.Height). A drop lower than that never snaps in any
                        ' placement and ends at the home position.
                        If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_5 gives "coul12_5d". The trailing letter picks the
                            ' candidate's edge (d, g or b). couleur1 has to be set before
                            ' couleur_triangle runs, and couleur is read only after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: within 10 px either way of the slot 30 px right of the
                            ' candidate. Example: a candidate at Top 100, Left 200 and a drop at
                            ' Top 104, Left 236 give differences of 4 and 6, so the piece snaps to
                            ' Top 100, Left 230.
                            If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left + 30) <= 10 And triangle1_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's d edge must have colour 2 or 4 for this piece's
                                ' g edge to join it. Any other colour rejects the drop.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffre is set to the same edge key just before chiffrage.
                                    ' The value left in chiffred is copied into chiffre2d straight
                                    ' away, because every later chiffrage call reuses those
                                    ' fields.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snap to the exact slot and lock the piece by disabling it.
                                    ' From now on, scans treat it as placed, and the neighbour
                                    ' checks below compare against these exact coordinates with no
                                    ' tolerance.
                                    triangle1_4.Top = ctrl.Top
                                    triangle1_4.Left = ctrl.Left + 30
                                    triangle1_4.Enabled = False
                                    ' trg1 gates both neighbour checks and the calculation window
                                    ' for this placement. It also keeps placements 2 and 3 from
                                    ' being tried.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle1_1's
                                    ' position and ends the handler at once, even if a later
                                    ' candidate could have matched. Nothing has been locked yet,
                                    ' so Enabled is left alone here.
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, the right-hand neighbour must sit exactly 30 px further right on the same
        ' Top. Equality is used because both pieces sit on snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces this piece's d edge and is accepted
                                ' with colour 3 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle1_4.Left + 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the left operand of calculation row 2,
                                        ' and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting a neighbour undoes the snap: the piece returns
                                        ' home and is re-enabled, because the snap above disabled
                                        ' it. Flags already set stay set, but the early exit skips
                                        ' the calculation window and the counter.
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check for placement 1: a piece exactly 53 px above at the same Left, joined
        ' through its b edge, which must have colour 1 or 4. It supplies chiffre4b for calculation
        ' row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by placement 2, so only the
                                        ' placement that snapped on this drop decides its value.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        triangle1_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: the drop is undone if any placed piece with an even suffix (_2, _4 or _6)
        ' already sits at exactly this piece's position. It runs whether or not placement 1
        ' snapped; without a snap it compares against the release position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since after a
                            ' snap it is disabled and sits at its own position.
                            If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                triangle1_4.Enabled = True
                                triangle1_4.Top = triangle1_1.Top
                                triangle1_4.Left = triangle1_1.Left
                                triangle1_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a snapped drop opens a calculation window, and each accepted drop creates a new
        ' calculseul instance. Show returns immediately, so the labels are filled while the window
        ' is already on screen.
        If trg1 = 1 Then
            Dim calcul_seul As New calculseul
            calcul_seul.Show()
            ' Row 1 pairs the left-hand piece's d number with this piece's g number (6). operation
            ' picks the sign: 1 is addition in fixed order, 2 and 4 put the operand that compares
            ' greater first, and 3 is multiplication in random order.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 4 against chiffre1g = 6 fails the test, so the row reads 6
                ' - 4. On a tie, the piece's own number goes first, which gives the same row.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer, and Rnd stays below 1, so Int(2 * Rnd()
                ' + 1) is 1 or 2. A result of 1 puts the neighbour's number first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the greater operand first, so the dividend is never the
                ' smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If

            ' Row 2 exists only when the right-hand neighbour matched: its g number against this
            ' piece's d number (5), with the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each multiplication row draws its own order, so the three rows of one window
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number with this piece's h number (3).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = ":"
                End If
            End If
            ' An unused row is filled with "/" and its result box disabled, so only rows built
            ' above can be answered.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole row.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand label of an active row gets nombrechiffre
            ' as a multiplier prefix. Labels of rows that did not match are left untouched.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = nombrechiffre & " x"
                calcul_seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = nombrechiffre & " x"
                    calcul_seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = nombrechiffre & " x"
                    calcul_seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Placement 2, tried only if placement 1 did not snap: this piece sits 30 px to the left
        ' of a placed odd-suffixed piece. The candidate's g edge must have colour 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 95,
                                ' Left 178 give differences of -5 and 8 against the slot at Left
                                ' 170. Both lie within 10 px, so the piece snaps to Top 100, Left
                                ' 170.
                                If triangle1_4.Top - ctrl.Top <= 10 And triangle1_4.Top - ctrl.Top >= -10 And triangle1_4.Left - (ctrl.Left - 30) <= 10 And triangle1_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_4.Top = ctrl.Top
                                        triangle1_4.Left = ctrl.Left - 30
                                        triangle1_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in placement 1, a colour mismatch on the first
                                        ' candidate within range returns the piece home and stops,
                                        ' without trying placement 3.
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is the piece exactly 30 px further left, joined through its d
            ' edge with colour 2 or 4. Its number goes to chiffre3d, a field placement 3 also
            ' writes.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece above is checked exactly as in placement 1 (53 px up, b edge, colour 1 or
            ' 4), writing chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle1_4.Top - 53 = ctrl3.Top And triangle1_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after placement 1. It runs even when placement 2 did not snap
            ' either, against the release position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for placement 2 mirror placement 1 with the sides swapped: the right-hand
            ' piece's g number with d (5), the left neighbour's d number with g (6), and the upper
            ' neighbour's b number with h (3).
            If trg2 = 1 Then
                Dim calcul_seul2 As New calculseul
                calcul_seul2.Show()
                If operation = 1 Then
                    calcul_seul2.chiffre1.Text = chiffre2g
                    calcul_seul2.chiffre2.Text = chiffre1d
                    calcul_seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 against chiffre1d = 5 passes, so subtraction shows 9
                    ' - 5; a value below 5 would be placed second.
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul2.chiffre1.Text = chiffre2g
                        calcul_seul2.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul2.chiffre1.Text = chiffre1d
                        calcul_seul2.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul2.signe1.Text = ":"
                End If

                ' Row 2 of this window uses this piece's g number (6), because the left neighbour
                ' touches the g edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul2.chiffre3.Text = chiffre3d
                        calcul_seul2.chiffre4.Text = chiffre1g
                        calcul_seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul2.chiffre3.Text = chiffre3d
                            calcul_seul2.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul2.chiffre3.Text = chiffre1g
                            calcul_seul2.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul2.chiffre5.Text = chiffre4b
                        calcul_seul2.chiffre6.Text = chiffre1h
                        calcul_seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul2.chiffre5.Text = chiffre4b
                            calcul_seul2.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1h
                            calcul_seul2.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul2.chiffre5.Text = chiffre4b
                            calcul_seul2.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1h
                            calcul_seul2.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul2.chiffre5.Text = chiffre4b
                            calcul_seul2.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul2.chiffre5.Text = chiffre1h
                            calcul_seul2.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul2.signe3.Text = ":"
                    End If
                End If
                ' The placeholders and disabled boxes follow the same rules as for placement 1,
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calcul_seul2.chiffre3.Text = "/"
                    calcul_seul2.chiffre4.Text = "/"
                    calcul_seul2.resultat2.Text = "/"
                    calcul_seul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul_seul2.chiffre5.Text = "/"
                    calcul_seul2.chiffre6.Text = "/"
                    calcul_seul2.resultat3.Text = "/"
                    calcul_seul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul2.total.Text = "/"
                    calcul_seul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul2.m1.Text = nombrechiffre & " x"
                    calcul_seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul_seul2.m3.Text = nombrechiffre & " x"
                        calcul_seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul2.m5.Text = nombrechiffre & " x"
                        calcul_seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Placement 3, tried only when neither side placement snapped: this piece hangs 53 px
        ' below a placed odd-suffixed piece at the same Left. The candidate's b edge must have
        ' colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle1_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 158,
                                ' Left 195 give 158 - 100 - 53 = 5 and 195 - 200 = -5. Both lie
                                ' within 10 px, so the piece snaps to Top 153, Left 200.
                                If triangle1_4.Top - ctrl.Top - 53 <= 10 And triangle1_4.Top - ctrl.Top - 53 >= -10 And triangle1_4.Left - ctrl.Left <= 10 And triangle1_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_4.Top = ctrl.Top + 53
                                        triangle1_4.Left = ctrl.Left
                                        triangle1_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle1_4.Top = triangle1_1.Top
                                        triangle1_4.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the snapped spot, the left neighbour (30 px left, d edge, colour 2 or 4) feeds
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
                                    If triangle1_4.Left - 30 = ctrl2.Left And triangle1_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour (30 px right, g edge, colour 3 or 4) feeds chiffre4g and trh3.
            ' The slot 53 px above is the piece this one hangs from, so it is not checked again.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle1_4.Left + 30 = ctrl3.Left And triangle1_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle1_4.Top = triangle1_1.Top
                                            triangle1_4.Left = triangle1_1.Left
                                            triangle1_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check, run for placement 3 whether or not it snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_4.Top = ctrl4.Top And triangle1_4.Left = ctrl4.Left And ctrl4.Name <> "triangle1_4" Then

                                    triangle1_4.Enabled = True
                                    triangle1_4.Top = triangle1_1.Top
                                    triangle1_4.Left = triangle1_1.Left
                                    triangle1_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for placement 3: the upper piece's b number with h (3), the left neighbour's d
            ' number with g (6), and the right neighbour's g number with d (5).
            If trg3 = 1 Then
                Dim calcul_seul3 As New calculseul
                calcul_seul3.Show()
                If operation = 1 Then
                    calcul_seul3.chiffre1.Text = chiffre2b
                    calcul_seul3.chiffre2.Text = chiffre1h
                    calcul_seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul3.chiffre1.Text = chiffre2b
                        calcul_seul3.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1h
                        calcul_seul3.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul3.chiffre1.Text = chiffre2b
                        calcul_seul3.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1h
                        calcul_seul3.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul3.chiffre1.Text = chiffre2b
                        calcul_seul3.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul3.chiffre1.Text = chiffre1h
                        calcul_seul3.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre3.Text = chiffre3d
                        calcul_seul3.chiffre4.Text = chiffre1g
                        calcul_seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul3.chiffre3.Text = chiffre3d
                            calcul_seul3.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul3.chiffre3.Text = chiffre1g
                            calcul_seul3.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here uses the d edge (5), because in this placement the third neighbour
                ' touches the right side rather than the top.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul3.chiffre5.Text = chiffre4g
                        calcul_seul3.chiffre6.Text = chiffre1d
                        calcul_seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul3.chiffre5.Text = chiffre4g
                            calcul_seul3.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1d
                            calcul_seul3.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul3.chiffre5.Text = chiffre4g
                            calcul_seul3.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1d
                            calcul_seul3.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul3.chiffre5.Text = chiffre4g
                            calcul_seul3.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul3.chiffre5.Text = chiffre1d
                            calcul_seul3.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    calcul_seul3.chiffre3.Text = "/"
                    calcul_seul3.chiffre4.Text = "/"
                    calcul_seul3.resultat2.Text = "/"
                    calcul_seul3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul_seul3.chiffre5.Text = "/"
                    calcul_seul3.chiffre6.Text = "/"
                    calcul_seul3.resultat3.Text = "/"
                    calcul_seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul3.total.Text = "/"
                    calcul_seul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul3.m1.Text = nombrechiffre & " x"
                    calcul_seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul_seul3.m3.Text = nombrechiffre & " x"
                        calcul_seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul3.m5.Text = nombrechiffre & " x"
                        calcul_seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No placement snapped, because the drop was too low, no placed piece was within 10 px of
        ' a slot, or no candidate existed. The piece goes back to triangle1_1's position and stays
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_4.Top = triangle1_1.Top
            triangle1_4.Left = triangle1_1.Left
        End If
        ' Only a snapped drop counts, and every early exit above skips this step, so a rejected
        ' drop never raises the running total shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
