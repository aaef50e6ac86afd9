' Handles a mouse release on the draggable triangle18_4 piece. A button-2 release swaps it for
' triangle18_5. Any other release tries to snap it to a piece already fixed on Panel1 and builds
' an arithmetic exercise from the touching sides. Three placements are tried in order (right of a
' fixed piece, left of it, then below it), and each later one runs only while the trg1, trg2 and
' trg3 flags show no earlier match. Colour and number lookups go through shared form fields: the
' code sets couleur1 or chiffre, calls couleur_triangle or chiffrage, then reads couleur or
' chiffred/chiffreg/chiffreb. A colour mismatch or an overlap sends the piece back to
' triangle18_1's position; a success opens a calculseul window and increments the placed-piece
' counter.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle18_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_4.MouseUpEvent
        ' Button 2 swaps the visible piece to triangle18_5, and the placement checks below do not
        ' run for triangle18_4.
        If e.button = 2 Then
            triangle18_4.Visible = False
            triangle18_5.Visible = True
            triangle18_5.BringToFront()
            ' Leaving here keeps _mouseDown and all contact flags from the previous drop as they
            ' were, since the resets below are never reached.
            Exit Sub
        End If
        ' Only a button-1 release clears the drag state; a release of any other button besides 2
        ' still runs the placement logic with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' All nine contact flags are cleared on each release so that nothing from an earlier drop
        ' leaks in. Set 1 means right-of, right neighbour and piece above. Set 2 means left-of,
        ' left neighbour and piece above. Set 3 means below, left neighbour and right neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this piece's own sides. g is paired with a neighbour's d
        ' side and d with a neighbour's g side. h is paired with the b side of the piece above it.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 9
        ' First attempt: look for a fixed odd-indexed piece whose slot 30 px to its right is
        ' within 10 px of the drop point. The loops build 61 × 3 = 183 names and compare each one
        ' against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Names come out as, e.g., triangle7_3. Only odd second indices 1, 3 and 5 are
                ' tried, so triangle18_4 can never be its own candidate here.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already fixed on the board, since a snap
                        ' below sets it that way. The Top test only allows snapping above a line
                        ' one triangle1_1 height over socle1. For example, with socle1.Top = 500
                        ' and a height of 53, Top must be 446 or less.
                        If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_5 gives the key coul12_5d. Length 12 exceeds any suffix
                            ' built here, so the whole remainder is always taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call as the colour code for the key
                            ' in couleur1, so that key has to be assigned before the call.
                            couleur_triangle()
                            ' This is a ±10 px window on both axes around (ctrl.Top, ctrl.Left +
                            ' 30). For example, ctrl at (200, 100) and a drop at Top 205, Left 133
                            ' give differences 5 and 3, so the piece snaps to (200, 130).
                            If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left + 30) <= 10 And triangle18_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d-side contact accepts codes 3 and 4. The g-side checks accept
                                ' 2 or 4 and the b-side checks accept 1 or 4, so code 4 passes on
                                ' every side.
                                If couleur = 3 Or couleur = 4 Then

                                    ' The number lookup uses the same key as the colour lookup,
                                    ' and chiffred is read after chiffrage as the number on that d
                                    ' side.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d feeds row 1 of the exercise, against this piece's
                                    ' chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snapping writes exact slot coordinates. The neighbour checks
                                    ' below rely on this, because they compare positions with =
                                    ' and use no tolerance.
                                    triangle18_4.Top = ctrl.Top
                                    triangle18_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as fixed, which is the same mark
                                    ' every scan here looks for on other pieces.
                                    triangle18_4.Enabled = False
                                    ' The scan does not stop after a match. Any later fixed piece
                                    ' in range is tested against the new snapped position and can
                                    ' move the piece again or reject it.
                                    trg1 = 1
                                Else
                                    ' At a wrong-coloured slot the piece goes back to where
                                    ' triangle18_1 sits and the handler ends, so no exercise is
                                    ' shown and nothing is counted.
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: after a snap at, e.g., Left 130, a fixed piece at exactly Left 160
        ' on the same Top touches this piece's d side, so that neighbour's g side is looked up.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g because the neighbour touches with its left
                                ' side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle18_4.Left + 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 are the ones accepted for a g-side contact.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the exercise, opposite
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here also re-enables the piece, undoing the
                                        ' fixed mark set when it snapped, so it can be dragged
                                        ' again.
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Piece above: a fixed piece exactly 53 px higher at the same Left touches this piece's h
        ' side with its b side. For example, a snapped Top of 200 needs that piece at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 are the ones accepted for a b-side contact.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row 3 of the exercise, opposite
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap test against even-indexed pieces (second index 2, 4 or 6). A fixed one at
        ' exactly the same Top and Left means the slot is taken, so the drop is undone. The test
        ' runs even when nothing snapped; in that case it only triggers if the piece sits exactly
        ' on such a piece.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle18_4 is itself part of this scan and, once snapped, is
                            ' disabled at its own position, so the name test stops it from
                            ' matching itself.
                            If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                ' Flags already set remain set, but the handler ends before any
                                ' exercise or counting.
                                triangle18_4.Enabled = True
                                triangle18_4.Top = triangle18_1.Top
                                triangle18_4.Left = triangle18_1.Left
                                triangle18_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise for a right-of placement. Row 1 is always filled; rows 2 and 3 are
        ' filled only if the matching neighbour was found.
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful drop, and its fields are
            ' filled after Show, while it is already visible.
            Dim malecalcul As New calculseul
            malecalcul.Show()
            ' operation picks the sign. 1 adds in the given order, 2 subtracts and 4 divides with
            ' the larger number first, and 3 multiplies in random order.
            If operation = 1 Then
                malecalcul.chiffre1.Text = chiffre2d
                malecalcul.chiffre2.Text = chiffre1g
                malecalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For example, chiffre2d = 4 and chiffre1g = 9 fail this test, so the else branch
                ' shows 9 - 4. On a tie the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    malecalcul.chiffre1.Text = chiffre2d
                    malecalcul.chiffre2.Text = chiffre1g
                Else
                    malecalcul.chiffre1.Text = chiffre1g
                    malecalcul.chiffre2.Text = chiffre2d
                End If
                malecalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each coin toss.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2 with equal
                ' odds. For example, Rnd = 0.7 gives 2.4 and mul = 2, which puts chiffre1g first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    malecalcul.chiffre1.Text = chiffre2d
                    malecalcul.chiffre2.Text = chiffre1g
                Else
                    malecalcul.chiffre1.Text = chiffre1g
                    malecalcul.chiffre2.Text = chiffre2d
                End If
                malecalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    malecalcul.chiffre1.Text = chiffre2d
                    malecalcul.chiffre2.Text = chiffre1g
                Else
                    malecalcul.chiffre1.Text = chiffre1g
                    malecalcul.chiffre2.Text = chiffre2d
                End If
                malecalcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was matched: its g side against
            ' this piece's d side.
            If trd1 = 1 Then
                If operation = 1 Then
                    malecalcul.chiffre3.Text = chiffre3g
                    malecalcul.chiffre4.Text = chiffre1d
                    malecalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Same larger-first rule for subtraction in this row; for example, chiffre3g =
                    ' 2 against chiffre1d = 3 shows 3 - 2.
                    If chiffre3g > chiffre1d Then
                        malecalcul.chiffre3.Text = chiffre3g
                        malecalcul.chiffre4.Text = chiffre1d
                    Else
                        malecalcul.chiffre3.Text = chiffre1d
                        malecalcul.chiffre4.Text = chiffre3g
                    End If
                    malecalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        malecalcul.chiffre3.Text = chiffre3g
                        malecalcul.chiffre4.Text = chiffre1d
                    Else
                        malecalcul.chiffre3.Text = chiffre1d
                        malecalcul.chiffre4.Text = chiffre3g
                    End If
                    malecalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        malecalcul.chiffre3.Text = chiffre3g
                        malecalcul.chiffre4.Text = chiffre1d
                    Else
                        malecalcul.chiffre3.Text = chiffre1d
                        malecalcul.chiffre4.Text = chiffre3g
                    End If
                    malecalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a piece above was matched: its b side against this piece's
            ' h side.
            If trh1 = 1 Then
                If operation = 1 Then
                    malecalcul.chiffre5.Text = chiffre4b
                    malecalcul.chiffre6.Text = chiffre1h
                    malecalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        malecalcul.chiffre5.Text = chiffre4b
                        malecalcul.chiffre6.Text = chiffre1h
                    Else
                        malecalcul.chiffre5.Text = chiffre1h
                        malecalcul.chiffre6.Text = chiffre4b
                    End If
                    malecalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        malecalcul.chiffre5.Text = chiffre4b
                        malecalcul.chiffre6.Text = chiffre1h
                    Else
                        malecalcul.chiffre5.Text = chiffre1h
                        malecalcul.chiffre6.Text = chiffre4b
                    End If
                    malecalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        malecalcul.chiffre5.Text = chiffre4b
                        malecalcul.chiffre6.Text = chiffre1h
                    Else
                        malecalcul.chiffre5.Text = chiffre1h
                        malecalcul.chiffre6.Text = chiffre4b
                    End If
                    malecalcul.signe3.Text = ":"
                End If
            End If
            ' A row without a contact shows "/" in both operands and the result, and its result
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                malecalcul.chiffre3.Text = "/"
                malecalcul.chiffre4.Text = "/"
                malecalcul.resultat2.Text = "/"
                malecalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                malecalcul.chiffre5.Text = "/"
                malecalcul.chiffre6.Text = "/"
                malecalcul.resultat3.Text = "/"
                malecalcul.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                malecalcul.total.Text = "/"
                malecalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets a nombrechiffre
            ' prefix; for example, nombrechiffre = 3 shows "3 x". Blanked rows keep their labels.
            If chiffremultiple = 1 Then
                malecalcul.m1.Text = nombrechiffre & " x"
                malecalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    malecalcul.m3.Text = nombrechiffre & " x"
                    malecalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    malecalcul.m5.Text = nombrechiffre & " x"
                    malecalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, made only if no right-of slot matched. This is the mirror case: the
        ' piece lands 30 px left of a fixed piece and touches that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The ±10 px window is now centred on ctrl.Left - 30. For example,
                                ' ctrl.Left = 100 accepts a Left from 60 to 80 and snaps to 70.
                                If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And triangle18_4.Left - (ctrl.Left - 30) <= 10 And triangle18_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g-side contact accepts codes 2 and 4, the same as the
                                    ' right-neighbour check of the first placement.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g feeds row 1, opposite this piece's d side
                                        ' (chiffre1d).
                                        chiffre2g = chiffreg
                                        triangle18_4.Top = ctrl.Top
                                        triangle18_4.Left = ctrl.Left - 30
                                        triangle18_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and nowhere else in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The neighbour and overlap scans for this placement sit inside trg1 = 0, so they cannot
        ' run after a right-of snap.
        If trg1 = 0 Then
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' Left-hand neighbour: a fixed piece exactly 30 px further
                                    ' left on the same Top touches this piece's g side, so its d
                                    ' side is looked up.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d feeds row 2, opposite chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Piece above uses the same 53 px rule as in the first placement and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap test runs whenever trg1 is 0, even if the left-of scan found no slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise for the left-of placement: row 1 pairs the contacted g side with chiffre1d,
            ' row 2 the left neighbour's d side with chiffre1g, and row 3 the piece above with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul1 As New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first for subtraction; for example, chiffre2g = 7 against
                    ' chiffre1d = 3 shows 7 - 3.
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, with a fresh seed for each row.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division uses the same larger-first ordering.
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If

                ' Row 2 is filled only when a left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when a piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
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
                ' Unmatched rows are blanked and their result boxes disabled, as in the first
                ' placement.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                ' The total is disabled when only row 1 is present.
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If
                ' The nombrechiffre prefix goes only on rows that were actually filled.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, made only when neither side placement matched. The piece hangs 53 px
        ' below a fixed piece and touches that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height gate applies as in the side placements; the
                            ' neighbour scans after a snap do not check it.
                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This is a ±10 px window around (ctrl.Top + 53, ctrl.Left). For
                                ' example, ctrl at Top 100 accepts a Top from 143 to 163, and Left
                                ' must be within 10 of ctrl.Left.
                                If triangle18_4.Top - ctrl.Top - 53 <= 10 And triangle18_4.Top - ctrl.Top - 53 >= -10 And triangle18_4.Left - ctrl.Left <= 10 And triangle18_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly one row down, so the
                                        ' neighbour scans can use exact equality.
                                        triangle18_4.Top = ctrl.Top + 53
                                        triangle18_4.Left = ctrl.Left
                                        triangle18_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour on the same Top, checked on its d side. The result reuses chiffre3d
            ' and goes into flag trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour 30 px further right, checked on its g side. Its number goes to
            ' chiffre4g and its flag is trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_4.Left + 30 = ctrl3.Left And triangle18_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g feeds row 3 of this exercise, opposite
                                            ' chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap test for the hanging placement, with the same self-exclusion by name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise for the hanging placement: row 1 pairs the b side above with chiffre1h, row
            ' 2 the left neighbour with chiffre1g, and row 3 the right neighbour with chiffre1d.
            If trg3 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first; for example, chiffre2b = 5 against chiffre1h = 9 shows 9 - 5.
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random order for multiplication, drawn the same way as in the other
                    ' exercises.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 is filled only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Blanking of unmatched rows, as in the other two exercises.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Prefixes go on filled rows only.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement matched at all, so the piece returns to triangle18_1's position without
        ' being counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_4.Top = triangle18_1.Top
            triangle18_4.Left = triangle18_1.Left
        End If
        ' Any successful snap adds one to the placed-piece count and shows it in compteur.
        ' Rejected drops leave through Exit Sub earlier, so they never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
