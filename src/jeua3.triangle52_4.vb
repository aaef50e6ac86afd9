' Handles the mouse release of the draggable piece triangle52_4 on Panel1. A right release swaps
' it for triangle52_5. A left release tries three placements in order: directly right of an
' already placed odd-numbered piece, directly left of one, then directly below one. Each placement
' uses a ±10 px snap window and checks edge colours through couleur_triangle and edge numbers
' through chiffrage. After a snap, the remaining neighbours are checked, and an overlap with a
' placed even-numbered piece undoes the move. A successful snap opens a calculseul window with one
' arithmetic row per touching neighbour and increments the placement counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle52_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_4.MouseUpEvent
        ' Button 2 swaps this piece for triangle52_5. The snap checks below do not run after a right
        ' release.
        If e.button = 2 Then
            triangle52_4.Visible = False
            ' triangle52_5 is shown wherever it already is; this handler does not copy
            ' triangle52_4's position onto it.
            triangle52_5.Visible = True : triangle52_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the drag flag. Any other button except 2 (for example the
        ' middle one) still runs the snap logic below, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' These nine flags record which neighbours were found on this release. The digit names the
        ' attempt: 1 is right of a piece, 2 is left of a piece, 3 is below a piece. trg marks the
        ' anchor that caused the snap, while trd and trh mark the second and third neighbours.
        ' They are cleared on every release because the later branches, the home return and the
        ' counter test all read them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' This piece's own numbers, fixed per piece. The calculseul rows below show the pairing:
        ' chiffre1g goes with the neighbour touching it on the left, chiffre1d with the neighbour
        ' on the right, and chiffre1h with the piece above.
        chiffre1g = 4 : chiffre1d = 2 : chiffre1h = 6
        ' First attempt: look for a placed odd-numbered piece (suffix 1, 3 or 5, positions 1 to
        ' 61) that this piece can sit just to the right of. Each candidate name is built and then
        ' matched against every control in Panel1, so each name costs a full pass over the panel's
        ' controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The Top test rejects releases
                        ' lower than socle1.Top minus one piece height, so a piece dropped down
                        ' there is never snapped by this attempt.
                        If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle". For
                            ' triangle12_3 this gives coul12_3d, and the final letter selects
                            ' which edge of the neighbour is looked up. The handler then tests
                            ' couleur after couleur_triangle has run on this name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: this piece must lie within 10 px of the spot 30 px
                            ' right of ctrl, on ctrl's row. Example: ctrl at Left 100, Top 200,
                            ' released at Left 127, Top 205. The differences are 127 - 130 = -3
                            ' and 205 - 200 = 5, both within 10, so the piece snaps to Left 130,
                            ' Top 200.
                            If (triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10) And (triangle52_4.Left - (ctrl.Left + 30) <= 10 And triangle52_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour 3 or 4 is accepted on the anchor's d edge. Any other
                                ' value inside the window sends the piece home and ends the
                                ' handler. The left and below attempts are then not tried, and the
                                ' counter is not touched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works on the name placed in chiffre. Its result is
                                    ' read from chiffred and kept in chiffre2d as row 1's
                                    ' neighbour number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact grid spot so that the
                                    ' exact-equality neighbour checks and the overlap guard below
                                    ' can match against it.
                                    triangle52_4.Top = ctrl.Top
                                    triangle52_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is what every
                                    ' scan tests for. The loops keep running after a snap; they do
                                    ' not stop at the first match.
                                    triangle52_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour of the first attempt: a placed odd piece exactly 30 px to the right on
        ' the same Top. Exact equality is used because the anchor snap already aligned this piece
        ' to the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour's g edge faces this piece, and colours 1 to
                                ' 4 are all accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_4.Left + 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        ' The right neighbour's number comes back in chiffreg and
                                        ' is kept in chiffre3g for row 2.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch here the piece is re-enabled as well as
                                        ' moved home, because the snap above had already disabled
                                        ' it.
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed odd piece whose Top is exactly 53 px above this one at the
        ' same Left. Its b edge must be colour 1 or 4, and its number goes to chiffre4b for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px vertical step and the 30 px horizontal step are the
                                ' grid offsets that every placement check in this handler uses.
                                If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        triangle52_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if any placed even-numbered piece other than this one sits at exactly
        ' this position, the move is undone. The handler then ends before any calculation window
        ' opens or the counter changes. This guard runs even when nothing snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps this piece, which is even-numbered and disabled
                            ' after a snap, from matching its own position.
                            If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_4" Then
                                triangle52_4.Enabled = True
                                triangle52_4.Top = triangle52_1.Top
                                triangle52_4.Left = triangle52_1.Left
                                triangle52_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One calculseul window is opened per successful first attempt. Row 1 always pairs the
        ' left anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            ' Show is modeless, so the fields are filled after the window is already visible, and
            ' the handler does not wait for an answer.
            calcul1.Show()
            ' operation selects the row's sign: 1 adds, 2 subtracts with the greater-comparing
            ' value first, 3 multiplies in random order, and 4 divides with the greater-comparing
            ' value first. Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Example: chiffre2d 3 and chiffre1g 4 gives 4 - 3. Equal values take the Else
                    ' branch, which yields the same pair either way.
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2 with equal chance. A result of 1 puts the neighbour's
                        ' number first. Randomize reseeds from the system timer before each draw.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre1.Text = chiffre2d
                            calcul1.chiffre2.Text = chiffre1g
                        Else
                            calcul1.chiffre1.Text = chiffre1g
                            calcul1.chiffre2.Text = chiffre2d
                        End If
                        calcul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calcul1.chiffre1.Text = chiffre2d
                                calcul1.chiffre2.Text = chiffre1g
                            Else
                                calcul1.chiffre1.Text = chiffre1g
                                calcul1.chiffre2.Text = chiffre2d
                            End If
                            calcul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same sign and
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' mul is drawn again for each row, so in multiplication each row's
                            ' operand order is independent of the others.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul1.chiffre3.Text = chiffre3g
                                calcul1.chiffre4.Text = chiffre1d
                            Else
                                calcul1.chiffre3.Text = chiffre1d
                                calcul1.chiffre4.Text = chiffre3g
                            End If
                            calcul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calcul1.chiffre3.Text = chiffre3g
                                    calcul1.chiffre4.Text = chiffre1d
                                Else
                                    calcul1.chiffre3.Text = chiffre1d
                                    calcul1.chiffre4.Text = chiffre3g
                                End If
                                calcul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the number of the piece above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul1.chiffre5.Text = chiffre4b
                                calcul1.chiffre6.Text = chiffre1h
                            Else
                                calcul1.chiffre5.Text = chiffre1h
                                calcul1.chiffre6.Text = chiffre4b
                            End If
                            calcul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    calcul1.chiffre5.Text = chiffre4b
                                    calcul1.chiffre6.Text = chiffre1h
                                Else
                                    calcul1.chiffre5.Text = chiffre1h
                                    calcul1.chiffre6.Text = chiffre4b
                                End If
                                calcul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no neighbour is filled with "/" and its answer box is disabled, so the
            ' window asks only for rows that exist.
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
            ' When only row 1 is in use, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row gets nombrechiffre followed by " x" beside
            ' both operands. Rows 2 and 3 are labelled only if their neighbour was found.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x" : calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x" : calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x" : calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when the first found no anchor: place this piece just left of a
        ' placed odd piece, 30 px to its left. That piece's g edge faces this one and accepts
        ' colours 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200, released at Left 75, Top
                                ' 196. The differences are 75 - 70 = 5 and -4, both within 10, so
                                ' the piece snaps to Left 70, Top 200.
                                If (triangle52_4.Top - ctrl.Top <= 10 And triangle52_4.Top - ctrl.Top >= -10) And triangle52_4.Left - (ctrl.Left - 30) <= 10 And triangle52_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number is read from chiffreg and becomes
                                        ' row 1's first operand, paired with chiffre1d because the
                                        ' anchor is on this piece's right.
                                        chiffre2g = chiffreg
                                        triangle52_4.Top = ctrl.Top
                                        triangle52_4.Left = ctrl.Left - 30
                                        triangle52_4.Enabled = False
                                        trg2 = 1
                                        ' Only this attempt sets gauche, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        ' A colour mismatch on the right-hand anchor returns the
                                        ' piece home and ends the handler, so the below attempt is
                                        ' skipped.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is on the opposite side: a placed odd piece exactly 30 px to
            ' the left. Its d edge must be colour 3 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece-above check is the same as in the first attempt and reuses chiffre4b and
            ' row 3. At most one attempt reaches this point per release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_4.Top - 53 = ctrl3.Top And triangle52_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as after the first attempt, applied to the position chosen by
            ' the second.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_4" Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the right anchor's chiffre2g with chiffre1d. The sign and ordering
            ' rules match the first window.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 is built the same way as in the first window, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Missing rows are again filled with "/" and locked, and the total is locked when
                ' only row 1 exists.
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
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x" : calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x" : calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when neither side placement happened: put this piece 53 px below
        ' a placed odd piece. The upper piece's b edge must be colour 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200, released at Left 104, Top
                                ' 258. Here 258 - 200 - 53 = 5 and 104 - 100 = 4 are both within
                                ' 10, so the piece snaps to Left 100, Top 253.
                                If (triangle52_4.Top - ctrl.Top - 53 <= 10 And triangle52_4.Top - ctrl.Top - 53 >= -10) And triangle52_4.Left - ctrl.Left <= 10 And triangle52_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Setting Top to exactly 53 px below the anchor aligns
                                        ' this piece with the grid row that the side checks below
                                        ' compare against.
                                        triangle52_4.Top = ctrl.Top + 53
                                        triangle52_4.Left = ctrl.Left
                                        triangle52_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_4.Top = triangle52_1.Top
                                        triangle52_4.Left = triangle52_1.Left
                                        ' A colour mismatch on the upper anchor returns the piece
                                        ' home and ends the handler.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left side of the below placement: a placed odd piece exactly 30 px left whose d edge
            ' is colour 3 or 4. Its number goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_4.Left - 30 = ctrl2.Left And triangle52_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right side of the below placement: a placed odd piece exactly 30 px right whose g
            ' edge is colour 1 to 4. Its number goes to chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_4.Left + 30 = ctrl3.Left And triangle52_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_4.Top = triangle52_1.Top
                                            triangle52_4.Left = triangle52_1.Left
                                            triangle52_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard, applied to the below placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_4.Top = ctrl4.Top And triangle52_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_4" Then
                                    triangle52_4.Enabled = True
                                    triangle52_4.Top = triangle52_1.Top
                                    triangle52_4.Left = triangle52_1.Left
                                    triangle52_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the upper anchor's chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul3.chiffre1.Text = chiffre2b
                                    calcul3.chiffre2.Text = chiffre1h
                                Else
                                    calcul3.chiffre1.Text = chiffre1h
                                    calcul3.chiffre2.Text = chiffre2b
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Missing rows get "/" and disabled answer boxes, exactly as in the other two
                ' windows.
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
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The chiffremultiple labelling matches the other two windows, applied to
                ' whichever rows were found.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x" : calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x" : calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece returns to triangle52_1's position whether or not it
        ' was released near another piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_4.Top = triangle52_1.Top
            triangle52_4.Left = triangle52_1.Left
        End If
        ' compteurtriangle counts successful placements. It rises by one per release, however many
        ' neighbours were found, and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
