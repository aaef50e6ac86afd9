' Handles the mouse release on the triangle10_5 piece. A left release tries to snap it against an
' already placed piece: first one on its left, then one on its right, then one below it. Once
' anchored, the handler looks for further placed neighbours at exact offsets and checks that
' nothing already sits on the same spot. It then opens a calculseul form that pairs this piece's
' three fixed values with the values read from each neighbour. Colour and value lookups go through
' shared form fields, so each step must set couleur1 before calling couleur_triangle and chiffre
' before calling chiffrage, then read couleur or chiffred/chiffreg/chiffreh. A successful
' placement bumps compteurtriangle; a rejected one sends the piece back to triangle10_2's
' position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The result is carried entirely in form fields and control state. These are the trg/trd/trh
    ''' flags, the chiffre2x/3x/4h values, triangle10_5's Top, Left and Enabled, and
    ''' compteurtriangle. The handler returns nothing. Any Exit Sub below leaves the counter
    ''' untouched, because the increment sits at the very end.
    ''' </summary>
    Private Sub triangle10_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_5.MouseUpEvent

        ' The snap checks below do not run after a right release. Code 2 (right button) hides
        ' triangle10_5 and shows triangle10_6 in its place, in front of the other controls.
        If e.button = 2 Then
            triangle10_5.Visible = False
            triangle10_6.Visible = True
            triangle10_6.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. A code other than 1 or 2 still runs all the snap
        ' checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are form fields, so they must be zeroed on every release. Otherwise a flag
        ' left set by an earlier drop would open the calculseul form or bump the counter for this
        ' one. trgN records which anchoring branch succeeded; trdN and trhN record a side
        ' neighbour and a lower neighbour for that branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three values carried by triangle10_5 itself. chiffre1g is paired with a
        ' value read under a "d" key, chiffre1d with one read under a "g" key, and chiffre1b with
        ' one read under an "h" key. The rows of the calculseul form are built from these
        ' pairings.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 3

        ' This is the first anchoring attempt: an already placed piece lying about 30 pixels to
        ' the left. Only even-suffixed names (_2, _4, _6) for indices 1 to 61 are candidates. For
        ' every name the whole Panel1.Controls collection is scanned for a match, so the cost
        ' grows with the number of controls times 183 names.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                ' For example, a = 10 and b = 2 give the name "triangle10_2".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A candidate counts only if it is disabled, which is the placed state
                        ' this handler itself sets, and its Top is less than socle1.Top minus one
                        ' triangle height. The height is taken from triangle1_1.
                        If Ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix. The
                            ' length 12 just takes the rest of the name. "triangle10_2" therefore
                            ' gives "10_2", and couleur1 becomes "coul10_2d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is driven by the couleur1 set just above, and the
                            ' test below reads couleur afterwards. The assignment must come first.
                            couleur_triangle()
                            ' This is a tolerance of plus or minus 10 pixels on both axes, around
                            ' the candidate's Top and its Left + 30. Example: candidate at Top
                            ' 200, Left 100 and the piece dropped at Top 207, Left 138. The
                            ' differences are 7 and 138 - 130 = 8, both within range, so the piece
                            ' snaps to Top 200, Left 130.
                            If triangle10_5.Top - ctrl.top <= 10 And triangle10_5.Top - ctrl.top >= -10 And triangle10_5.Left - (ctrl.left + 30) <= 10 And triangle10_5.Left - (ctrl.left + 30) >= -10 Then
                                ' Only couleur 3 or 4 is accepted for the candidate's "d" side.
                                ' Any other value rejects the drop at once, and the piece returns
                                ' to triangle10_2's spot without the counter changing.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage uses the same "coul…d" key and leaves its answer
                                    ' in chiffred. That answer is copied to chiffre2d, which
                                    ' becomes the first operand of row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The piece takes the candidate's exact coordinates, not the
                                    ' dropped ones. That is why the later neighbour passes can
                                    ' test with plain equality instead of a tolerance.
                                    triangle10_5.top = ctrl.top
                                    triangle10_5.left = ctrl.left + 30
                                    ' Disabling marks the piece as placed. This is the same state
                                    ' every scan in this handler looks for, so the overlap check
                                    ' further down has to exclude triangle10_5 by name.
                                    triangle10_5.enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected: the piece goes back to triangle10_2's coordinates.
                                    ' Enabled is not touched on this path.
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    Exit Sub


                                End If
                            End If

                        End If

                    End If


                Next

            Next


        Next
        ' This pass runs only after a left anchor. It looks for a placed piece whose Left is
        ' exactly triangle10_5.Left + 30 at the same Top, meaning a right-hand neighbour. No
        ' socle1 height limit is applied to it.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                ' The right-hand neighbour is read through its "g" key, and the
                                ' value pairs with chiffre1d in row 2.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle10_5.Left + 30 = ctrl2.left And triangle10_5.Top = ctrl2.Top Then
                                    ' Only couleur 1 or 4 is accepted on the "g" side. A mismatch
                                    ' undoes the snap just made.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled is set back to True here because the anchor step
                                        ' above had disabled the piece. Without it, the returned
                                        ' piece would stay in the placed state.
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub


                                    End If
                                End If

                            End If

                        End If
                    Next
                Next

            Next
        End If
        ' This pass looks for a piece directly below: exactly 53 pixels lower, at the same Left.
        ' It is read through its "h" key; a match fills chiffre4h and sets trh1, and a mismatch
        ' sends the piece back.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle10_5.Top + 53 = ctrl3.top And triangle10_5.Left = ctrl3.Left Then
                                    ' Only couleur 2 or 4 is accepted on the "h" side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        triangle10_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If
                    Next
                Next

            Next

        End If
        ' This is the overlap guard. Any disabled odd-suffixed piece (_1, _3, _5) at exactly the
        ' same Top and Left cancels the placement. triangle10_5 is itself odd-suffixed and was
        ' just disabled, so it is excluded by name.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.name <> "triangle10_5" Then
                                ' Enabled is set back before and after the move. The piece must
                                ' leave this path in the unplaced state, because Exit Sub skips
                                ' the final fallback and the counter.
                                triangle10_5.Enabled = True
                                triangle10_5.Top = triangle10_2.Top
                                triangle10_5.Left = triangle10_2.Left
                                triangle10_5.Enabled = True
                                Exit Sub

                            End If

                        End If

                    End If

                Next
            Next
        Next


        ' The calculation form opens only when the left anchor held and none of the checks above
        ' exited early. Row 1 is always filled; rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on every successful drop. Its fields
            ' are filled after Show, so the form is visible while they are being written.
            Dim calcul As New calculseul
            calcul.Show()
            ' The shared operation value picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":". Row 1 pairs the left anchor's value chiffre2d with chiffre1g.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the difference is never
                ' negative. For example, chiffre2d = 5 against chiffre1g = 7 puts 7 first and
                ' gives 7 - 5.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g is shown first.
                ' Multiplication does not care about order, so only the display varies.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger value first, so the dividend is at least the
                ' divisor. For example, 2 against 7 is shown as 7 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.text = ":"

            End If
            ' Row 2 is filled only when a right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.text = "-"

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
                    calcul.signe2.text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.text = ":"

                End If

            End If
            ' Row 3 is filled only when a lower neighbour was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b

                    calcul.signe3.text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h

                    End If
                    calcul.signe3.text = ":"

                End If

            End If

            '"affiche la ligne=0 si un des trois nombres est = 0"

            If trd1 = 0 Then
                ' A missing right-hand neighbour blanks row 2 with "/" and disables its answer
                ' box. That box then cannot be filled in.
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.enabled = False
            End If
            If trh1 = 0 Then
                ' Likewise, a missing lower neighbour blanks and disables row 3.
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.enabled = False

            End If
            ' The total box is disabled only when both extra rows are absent, leaving row 1 as the
            ' single calculation.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a multiplier prefix. For example,
            ' nombrechiffre 3 gives "3 x". Prefixes are written for row 1 always and for rows 2
            ' and 3 only when those rows exist.
            If chiffremultiple = 1 Then

                calcul.m1.Text = CStr(nombrechiffre) + " x"
                calcul.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) + " x"
                    calcul.m4.Text = CStr(nombrechiffre) + " x"

                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) + " x"
                    calcul.m6.Text = CStr(nombrechiffre) + " x"

                End If

            End If


        End If
        ' This is the second anchoring attempt. It runs only if no left anchor was found, and
        ' looks for a placed piece about 30 pixels to the right of the drop point, with the same
        ' socle1 height limit as before.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then

                                ' This time the candidate is read through its "g" key, because the
                                ' piece is meeting that candidate from the left.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The tolerance is centred on the candidate's Left - 30. Example:
                                ' candidate at Top 200, Left 100 and the drop at Top 195, Left 64.
                                ' The differences are -5 and 64 - 70 = -6, so the piece snaps to
                                ' Top 200, Left 70.
                                If triangle10_5.Top - ctrl.top <= 10 And triangle10_5.Top - ctrl.top >= -10 And triangle10_5.Left - (ctrl.left - 30) <= 10 And triangle10_5.Left - (ctrl.left - 30) >= -10 Then
                                    ' Only couleur 1 or 4 is accepted, the same rule as for any
                                    ' "g" side. A mismatch returns the piece before anything has
                                    ' been disabled.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        ' The anchor's value goes to chiffre2g and pairs with
                                        ' chiffre1d in row 1 of this branch.
                                        chiffre2g = chiffreg

                                        triangle10_5.top = ctrl.top
                                        triangle10_5.left = ctrl.left - 30
                                        triangle10_5.enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch. No other path
                                        ' shown here resets it.
                                        gauche = 1

                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next

                Next


            Next
            ' With the piece snapped, this looks for a placed left-hand neighbour at exactly Left
            ' - 30, read through its "d" key.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle10_5.Left - 30 = ctrl2.left And triangle10_5.Top = ctrl2.Top Then
                                        ' A "d" side must be couleur 3 or 4, otherwise the snap is
                                        ' undone and the piece re-enabled.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            ' The left-hand neighbour's value pairs with chiffre1g
                                            ' in row 2 of this branch.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a piece exactly 53 pixels below, checked the same way as in the first
            ' branch. It fills chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle10_5.Top + 53 = ctrl3.top And triangle10_5.Left = ctrl3.Left Then
                                        ' Only couleur 2 or 4 is accepted on the "h" side.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left

                                            triangle10_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This repeats the odd-suffix overlap guard for the right-anchored position. An exact
            ' overlap cancels the placement before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' This branch builds its own calculseul form. Row 1 is chiffre2g against chiffre1d,
            ' row 2 is chiffre3d against chiffre1g, and row 3 is chiffre4h against chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then

                    ' Larger value first for subtraction. For example, chiffre2g = 4 against
                    ' chiffre1d = 2 stays as 4 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Again mul is 1 or 2, which only decides which operand is displayed first.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.text = "x"

                ElseIf operation = 4 Then

                    ' For division the larger value is the dividend, as in the other branches.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.text = ":"

                End If
                ' Row 2 exists only if a left-hand neighbour matched in this branch.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.text = "-"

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
                        calcul.signe2.text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.text = ":"

                    End If

                End If
                ' Row 3 exists only if trh2 was set by the lower-neighbour pass.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = ":"

                    End If


                End If

                '"affiche la ligne=0 si un des trois nombres est = 0"

                If trd2 = 0 Then
                    ' Without a left-hand neighbour, row 2 is shown as "/" and its answer box is
                    ' disabled.
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.enabled = False
                End If
                If trh2 = 0 Then
                    ' Without a lower neighbour, row 3 is blanked the same way.
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.enabled = False

                End If
                ' The total is disabled only when both optional rows are missing.
                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.enabled = False
                End If

                ' The multiplier prefixes follow the same rules as the first branch, using the
                ' trd2 and trh2 flags.
                If chiffremultiple = 1 Then

                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"

                    End If

                End If
            End If

        End If
        ' This is the third anchoring attempt. It runs only if neither side anchor held, and looks
        ' for a placed piece directly below the drop point, read through its "h" key.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And ctrl.top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The check is Top ≈ candidate.Top - 53 and Left ≈ candidate.Left,
                                ' each within 10 pixels. Example: candidate at Top 200, Left 100
                                ' and the drop at Top 150, Left 95. Then 150 - 200 + 53 = 3 and 95
                                ' - 100 = -5, so the piece snaps to Top 147, Left 100.
                                If triangle10_5.Top - ctrl.top + 53 <= 10 And triangle10_5.Top - ctrl.top + 53 >= -10 And triangle10_5.Left - ctrl.left <= 10 And triangle10_5.Left - ctrl.left >= -10 Then
                                    ' Only couleur 2 or 4 is accepted on the "h" side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        ' The lower anchor's value goes to chiffre2h and pairs
                                        ' with chiffre1b in row 1.
                                        chiffre2h = chiffreh

                                        triangle10_5.top = ctrl.top - 53
                                        triangle10_5.left = ctrl.left
                                        triangle10_5.enabled = False
                                        trg3 = 1

                                    Else
                                        triangle10_5.Top = triangle10_2.Top
                                        triangle10_5.Left = triangle10_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next

                Next
            Next
            ' After the vertical snap, this looks for a left-hand neighbour at exactly Left - 30,
            ' read through its "d" key. A match stores chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle10_5.Left - 30 = ctrl2.left And triangle10_5.Top = ctrl2.Top Then
                                        ' Only couleur 3 or 4 is accepted; otherwise the piece is
                                        ' re-enabled and returned.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"

                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a right-hand neighbour at exactly Left + 30, read through its "g"
            ' key. A match stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle10_5.Left + 30 = ctrl3.left And triangle10_5.Top = ctrl3.Top Then
                                        ' Only couleur 1 or 4 is accepted on the "g" side.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            ' Both side passes in this branch set the same trd3
                                            ' flag, so either neighbour alone enables row 2.
                                            trd3 = 1

                                        Else
                                            triangle10_5.Top = triangle10_2.Top
                                            triangle10_5.Left = triangle10_2.Left
                                            triangle10_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' This is the same exact-position overlap guard for odd-suffixed pieces, run after the
            ' vertical snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle10_5.Top = ctrl4.Top And triangle10_5.Left = ctrl4.Left And ctrl4.name <> "triangle10_5" Then
                                    triangle10_5.Enabled = True
                                    triangle10_5.Top = triangle10_2.Top
                                    triangle10_5.Left = triangle10_2.Left
                                    triangle10_5.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next
                Next
            Next

            ' This branch's calculseul form. Row 1 is chiffre2h against chiffre1b, and row 2 is
            ' chiffre3d against chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b

                    calcul.signe1.text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction keeps the larger of chiffre2h and chiffre1b first. For example,
                    ' 3 against 3 is not greater, so chiffre1b is shown first and the difference
                    ' is 0.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' mul is 1 or 2 and only swaps the display order of the two factors.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.text = "x"

                ElseIf operation = 4 Then

                    ' For division the larger value again becomes the dividend.
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b

                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h

                    End If
                    calcul.signe1.text = ":"

                End If
                ' Row 2 is built only when trd3 was set by one of the two side passes.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.text = "-"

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
                        calcul.signe2.text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g

                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.text = ":"

                    End If

                End If
                ' Row 3 depends on trh3 being 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b

                        calcul.signe3.text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b

                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h

                        End If
                        calcul.signe3.text = ":"

                    End If


                End If

                '"affiche la ligne=0 si un des trois nombres est = 0"

                If trd3 = 0 Then
                    ' Row 2 is blanked with "/" and its answer box disabled when no side neighbour
                    ' matched.
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.enabled = False
                End If
                If trh3 = 0 Then
                    ' Row 3 is blanked and its answer box disabled whenever trh3 is 0.
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.enabled = False

                End If
                ' The total box is disabled when neither optional row is in use.
                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.enabled = False
                End If

                ' The multiplier prefixes use the trd3 and trh3 flags for rows 2 and 3.
                If chiffremultiple = 1 Then

                    calcul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul.m4.Text = CStr(nombrechiffre) + " x"

                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul.m6.Text = CStr(nombrechiffre) + " x"

                    End If

                End If
            End If

        End If
        ' At most one of trg1, trg2 and trg3 can be 1, because each later branch runs only when
        ' the earlier ones failed. A successful drop therefore adds exactly one to the placement
        ' counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The on-screen counter is refreshed from the shared total right after the increment.
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was found at all, the piece returns to triangle10_2's position. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_5.Top = triangle10_2.Top
            triangle10_5.Left = triangle10_2.Left
        End If


    End Sub

End Class
