' Handles the mouse release on the triangle17_2 puzzle piece inside the jeua4 form. The right
' button swaps the piece for triangle17_3. Any other release tries three placements in turn, each
' only if the earlier ones failed: beside the right of a placed odd-numbered piece, beside its
' left, or below it. A placement must pass a colour test on the shared side, then on up to two
' further neighbours, then a check that no placed even-numbered piece sits on the same spot. A
' placement that passes every check opens a calculseul window built from the piece's values, the
' neighbours' values and the shared operation and chiffremultiple settings, and it raises the
' counter shown in compteur; any failed check sends the piece back to triangle17_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts share one pattern: a loose ±10 px snap onto an anchor piece,
    ''' then exact-pixel neighbour checks, then an overlap check. Every test reads a piece's colour
    ''' code through couleur1 → couleur_triangle() → couleur and its number through chiffre →
    ''' chiffrage() → chiffred/chiffreg/chiffreb. Those values are read straight after each call, so
    ''' that order must be kept wherever a check is added.
    ''' </summary>
    Private Sub triangle17_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_2.MouseUpEvent
        ' The right button hides this piece and shows triangle17_3 in front. The drop checks below
        ' do not run for triangle17_2 on the same release.
        If e.button = 2 Then
            triangle17_2.Visible = False
            triangle17_3.Visible = True
            triangle17_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any value other than 1 or 2 leaves
        ' _mouseDown as it was, but it still runs every drop check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they are reset on each release. A stale
        ' 1 would open a calculation window or raise the counter for a drop that never snapped.
        ' trg marks a successful snap, trd and trh mark a matching neighbour, and the digit 1, 2
        ' or 3 names the right, left or below attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own three side values. The calculation window pairs each one with
        ' the value of whichever neighbour touches that side.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 4

        ' The scan covers the names triangle1_1 to triangle61_5 with odd suffixes only (61 × 3 =
        ' 183 names). The inner For Each then looks for a control with each name in Panel1.
        ' triangle17_2 has an even suffix, so it never appears among these anchors.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled pieces, meaning pieces that are already placed, can act as
                        ' anchors. The drop also counts only while this piece's Top is above
                        ' socle1.Top minus triangle1_1.Height. For example, with socle1.Top 500
                        ' and a height of 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then
                            ' The string "triangle" fills positions 1 to 8, so Mid from position 9
                            ' returns the "N_M" suffix. For example, "triangle23_5" becomes
                            ' "23_5", which gives couleur1 = "coul23_5d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' The target point is 30 px to the right of the anchor at the same
                            ' Top, with ±10 px allowed on each axis. For example, an anchor at
                            ' Left 200, Top 100 and this piece at Left 237, Top 95 give
                            ' differences of 7 and −5. Both are within range, so the piece snaps
                            ' to Left 230, Top 100.
                            If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left + 30) <= 10 And triangle17_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's side code must be 1 or 4 for this right-hand
                                ' placement. Code 4 is accepted by every side test in this
                                ' handler, while 1, 3 and 2 each fit only the right, left and
                                ' below placements.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' The value is read from chiffred only after chiffrage() has
                                    ' run with chiffre set. It is stored as chiffre2d for row 1 of
                                    ' the calculation window.
                                    chiffre2d = (chiffred)
                                    triangle17_2.Top = ctrl.Top
                                    triangle17_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same state
                                    ' the scans in this handler look for on other pieces. The
                                    ' revert paths further down set Enabled back to True whenever
                                    ' a later check fails.
                                    triangle17_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece goes back to triangle17_1's
                                    ' spot and returns at once. No other anchor is tried and the
                                    ' counter does not change. Enabled is untouched here because
                                    ' no snap has disabled the piece on this path.
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the right-side neighbour check. The match is exact, with no tolerance, because
        ' placed pieces sit on the 30/53 px grid that the snap just aligned this piece to.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' After a snap to Left 230, Top 100, a neighbour counts only if it
                                ' sits exactly at Left 260, Top 100.
                                If triangle17_2.Left + 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then

                                    ' The neighbour's side code must be 3 or 4. The value then
                                    ' becomes chiffre3g for row 2 of the window.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        chiffre3g = (chiffreg)
                                        trd1 = 1

                                    Else

                                        ' The snap above disabled the piece, so this revert
                                        ' re-enables it. trg1 remains 1, but Exit Sub skips the
                                        ' window and the counter.
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the neighbour check above the piece, using a vertical offset of 53 px at the
        ' same Left. A snapped Top of 100 needs a neighbour at Top 47.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then

                                    ' The upper neighbour's code must be 2 or 4. Its value becomes
                                    ' chiffre4b for row 3 of the window.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = (chiffreb)
                                        trh1 = 1
                                    Else
                                        ' This failure path is the same as on the right side: the
                                        ' piece goes back to triangle17_1's spot, is enabled
                                        ' again, and the handler stops before any window opens.
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs over even-suffixed names, triangleN_2, _4 and _6. A placed piece
        ' of that set sitting exactly where this one now is rejects the drop. The check runs
        ' whether or not a snap happened.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle17_2 is itself even-suffixed
                            ' and has just been disabled by the snap. Without it, the piece would
                            ' match its own position and always be rejected.
                            If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                triangle17_2.Enabled = True
                                triangle17_2.Top = triangle17_1.Top
                                triangle17_2.Left = triangle17_1.Left
                                triangle17_2.Enabled = True

                                ' Exiting here skips both the calculation window and the counter
                                ' update, even though trg1 may already be 1.
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The window is shown before its fields are filled. Row 1 always exists after a snap, and
        ' rows 2 and 3 depend on trd1 and trh1. Each row pairs a neighbour's value with the
        ' matching value of this piece.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves row 1 without numbers or a sign.
            If operation = 1 Then
                calcul.chiffre1.Text = (chiffre2d)
                calcul.chiffre2.Text = (chiffre1g)
                calcul.signe1.Text = ("+")

            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first, so the shown difference is never
                ' negative. For example, chiffre2d = 3 and chiffre1g = 2 give "3 - 2", while 1 and
                ' 2 give "2 - 1". A tie takes the Else branch, which places the same number either
                ' way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)
                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)
                End If
                calcul.signe1.Text = ("-")

            ElseIf operation = 3 Then

                ' Rnd() returns a value in [0, 1), so 2 × Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. This only swaps the order of the factors, which leaves the
                ' product unchanged.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)

                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)

                End If

                calcul.signe1.Text = ("x")

            ElseIf operation = 4 Then

                ' Division also puts the larger value first, in the same way as subtraction, so
                ' the dividend is never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)
                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when a right-side neighbour matched. It pairs chiffre3g with
            ' the piece's own chiffre1g partner, chiffre1d, and uses the same ordering rules as
            ' row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre3.Text = (chiffre3g)
                    calcul.chiffre4.Text = (chiffre1d)
                    calcul.signe2.Text = ("+")

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)
                    End If
                    calcul.signe2.Text = ("-")

                ElseIf operation = 3 Then

                    ' Each row draws its own random order, so the three rows of a multiplication
                    ' can each show their factors in a different order.
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)
                    End If
                    calcul.signe2.Text = ("x")

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)

                    End If
                    calcul.signe2.Text = (":")
                End If
            End If

            ' Row 3 is filled only when an upper neighbour matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = (chiffre4b)
                    calcul.chiffre6.Text = (chiffre1h)
                    calcul.signe3.Text = ("+")

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = (chiffre4b)
                        calcul.chiffre6.Text = (chiffre1h)
                    Else
                        calcul.chiffre5.Text = (chiffre1h)
                        calcul.chiffre6.Text = (chiffre4b)
                    End If
                    calcul.signe3.Text = ("-")

                ElseIf operation = 3 Then

                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre5.Text = (chiffre4b)
                        calcul.chiffre6.Text = (chiffre1h)
                    Else
                        calcul.chiffre5.Text = (chiffre1h)
                        calcul.chiffre6.Text = (chiffre4b)

                    End If
                    calcul.signe3.Text = ("x")

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = (chiffre4b)
                        calcul.chiffre6.Text = (chiffre1h)
                    Else
                        calcul.chiffre5.Text = (chiffre1h)
                        calcul.chiffre6.Text = (chiffre4b)
                    End If
                    calcul.signe3.Text = (":")
                End If
            End If

            ' A missing neighbour leaves its row showing "/" in both operands and in the result
            ' box. The result box is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = ("/")
                calcul.chiffre4.Text = ("/")
                calcul.resultat2.Text = ("/")
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = ("/")
                calcul.chiffre6.Text = ("/")
                calcul.resultat3.Text = ("/")
                calcul.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both rows 2 and 3 are absent. With one of them
            ' present it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = ("/")
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown operand gets a prefix of nombrechiffre
            ' followed by " x". Rows 2 and 3 get the prefix only if they were filled.
            If chiffremultiple = 1 Then
                calcul.m1.Text = (nombrechiffre) & (" x")
                calcul.m2.Text = (nombrechiffre) & (" x")

                If trd1 = 1 Then
                    calcul.m3.Text = (nombrechiffre) & (" x")
                    calcul.m4.Text = (nombrechiffre) & (" x")
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = (nombrechiffre) & (" x")
                    calcul.m6.Text = (nombrechiffre) & (" x")
                End If

            End If
        End If

        ' The left placement is tried only when the right placement did not snap. A right
        ' placement that failed a check has already exited, so reaching this point means no
        ' right-hand anchor was in range.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same anchor filter as the right placement applies: a disabled
                            ' odd-suffixed piece, and the piece above the socle1 limit.
                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' The target point here is 30 px to the left of the anchor. For
                                ' example, an anchor at Left 200, Top 100 and the piece at Left
                                ' 165, Top 108 give differences of −5 and 8, so the piece snaps to
                                ' Left 170, Top 100.
                                If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left - 30) <= 10 And triangle17_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' For the left placement the anchor's side code must be 3 or
                                    ' 4, the mirror of the 1-or-4 rule on the right.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = (chiffreg)
                                        triangle17_2.Top = ctrl.Top
                                        triangle17_2.Left = ctrl.Left - 30
                                        triangle17_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. The handler never
                                        ' resets it.
                                        gauche = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the left snap, the next neighbour is looked for exactly 30 px further left.
            ' For example, Left 170 requires a neighbour at Left 140 with the same Top, and its
            ' side code must be 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = (chiffred)
                                            trd2 = 1
                                        Else
                                            ' The piece was disabled by the left snap, so this
                                            ' revert enables it again before sending it back.
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour check repeats the rule used in the right placement (Top − 53,
            ' same Left, code 2 or 4). The value goes into the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    couleur_triangle()

                                    If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = (chiffreb)
                                            trh2 = 1

                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check on even-suffixed pieces, with the same
            ' self-exclusion. It is needed here because the piece may now sit at a new left-hand
            ' spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                    triangle17_2.Enabled = True
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs chiffre2g with the piece's chiffre1d. Row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign and ordering rules are
            ' the same as in the first window.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = (chiffre2g)
                    calcul.chiffre2.Text = (chiffre1d)
                    calcul.signe1.Text = ("+")

                ElseIf operation = 2 Then

                    ' As before, subtraction puts the larger value first. For example, chiffre2g =
                    ' 4 and chiffre1d = 5 give "5 - 4".
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)
                    End If
                    calcul.signe1.Text = ("-")

                ElseIf operation = 3 Then

                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)
                    End If
                    calcul.signe1.Text = ("x")

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)

                    End If
                    calcul.signe1.Text = (":")
                End If

                ' Row 2 appears only when trd2 is 1, meaning the far-left neighbour matched with
                ' code 1 or 4.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = (chiffre3d)
                        calcul.chiffre4.Text = (chiffre1g)
                        calcul.signe2.Text = ("+")

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = ("-")

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

                        End If
                        calcul.signe2.Text = ("x")

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

                        End If
                        calcul.signe2.Text = (":")
                    End If
                End If

                ' Row 3 appears only when trh2 is 1, meaning the upper neighbour matched with code
                ' 2 or 4.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = (chiffre4b)
                        calcul.chiffre6.Text = (chiffre1h)
                        calcul.signe3.Text = ("+")

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = (chiffre4b)
                            calcul.chiffre6.Text = (chiffre1h)
                        Else
                            calcul.chiffre5.Text = (chiffre1h)
                            calcul.chiffre6.Text = (chiffre4b)

                        End If
                        calcul.signe3.Text = ("-")

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre5.Text = (chiffre4b)
                            calcul.chiffre6.Text = (chiffre1h)
                        Else
                            calcul.chiffre5.Text = (chiffre1h)
                            calcul.chiffre6.Text = (chiffre4b)

                        End If
                        calcul.signe3.Text = ("x")

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = (chiffre4b)
                            calcul.chiffre6.Text = (chiffre1h)
                        Else
                            calcul.chiffre5.Text = (chiffre1h)
                            calcul.chiffre6.Text = (chiffre4b)

                        End If
                        calcul.signe3.Text = (":")
                    End If
                End If

                ' Absent rows are filled with "/" and disabled, using the same rules as the right
                ' placement.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = ("/")
                    calcul.chiffre4.Text = ("/")
                    calcul.resultat2.Text = ("/")
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = ("/")
                    calcul.chiffre6.Text = ("/")
                    calcul.resultat3.Text = ("/")
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = ("/")
                    calcul.total.Enabled = False
                End If

                ' The multiple prefix follows the first window: row 1 is always prefixed, and rows
                ' 2 and 3 are prefixed only if present.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = (nombrechiffre) & (" x")
                    calcul.m2.Text = (nombrechiffre) & (" x")

                    If trd2 = 1 Then
                        calcul.m3.Text = (nombrechiffre) & (" x")
                        calcul.m4.Text = (nombrechiffre) & (" x")

                    End If

                    If trh2 = 1 Then
                        calcul.m5.Text = (nombrechiffre) & (" x")
                        calcul.m6.Text = (nombrechiffre) & (" x")
                    End If
                End If
            End If
        End If

        ' The below placement is tried only when neither side placement snapped.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same anchor filter applies: a disabled odd-suffixed piece, and
                            ' the piece above the socle1 limit.
                            If ctrl.Enabled = False And triangle17_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target point is 53 px below the anchor at the same Left. For
                                ' example, an anchor at Top 100, Left 200 and the piece at Top
                                ' 160, Left 195 give 160 − 100 − 53 = 7 and −5, so the piece snaps
                                ' to Top 153, Left 200.
                                If triangle17_2.Top - ctrl.Top - 53 <= 10 And triangle17_2.Top - ctrl.Top - 53 >= -10 And triangle17_2.Left - ctrl.Left <= 10 And triangle17_2.Left - ctrl.Left >= -10 Then
                                    ' The anchor's side code must be 2 or 4, the same rule the
                                    ' upper neighbour checks use in the other two placements.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' The anchor's value becomes chiffre2b for row 1 of this
                                        ' window. Row 1 pairs it with chiffre1h.
                                        chiffre2b = (chiffreb)
                                        triangle17_2.Top = ctrl.Top + 53
                                        triangle17_2.Left = ctrl.Left
                                        triangle17_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Below an anchor, the side neighbours are checked next. First comes the piece exactly
            ' 30 px to the left, whose side code must be 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    ' For example, after snapping to Left 200, Top 153, the left
                                    ' neighbour must be exactly at Left 170, Top 153.
                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = (chiffred)
                                            trd3 = 1
                                        Else
                                            ' This revert re-enables the piece, because the snap
                                            ' under the anchor had disabled it.
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next comes the neighbour exactly 30 px to the right, whose side code must be 3 or 4.
            ' Its value goes into chiffre4g, not chiffre4b, and row 3 of this window uses it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    ' Continuing the example, the right neighbour must be exactly
                                    ' at Left 230, Top 153.
                                    If triangle17_2.Left + 30 = ctrl3.Left And triangle17_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = (chiffreg)
                                            trh3 = 1

                                        Else
                                            ' This revert behaves like every other neighbour
                                            ' failure: the piece is sent back to triangle17_1's
                                            ' spot, enabled again, and the handler stops with no
                                            ' window.
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next
            End If

            ' The overlap check on even-suffixed pieces runs once more, this time for the spot
            ' below the anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The self-exclusion by name applies here as well, since the
                                ' snapped piece is disabled and would otherwise match its own
                                ' position.
                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And ctrl4.Name <> "triangle17_2" Then
                                    triangle17_2.Enabled = True
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    triangle17_2.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next
            Next


            ' Row 1 pairs chiffre2b with chiffre1h. Row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d. The sign and ordering rules are the same as
            ' before.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = (chiffre2b)
                    calcul.chiffre2.Text = (chiffre1h)
                    calcul.signe1.Text = ("+")

                ElseIf operation = 2 Then

                    ' The larger value goes first for subtraction. For example, chiffre2b = 6 and
                    ' chiffre1h = 4 give "6 - 4".
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = (chiffre2b)
                        calcul.chiffre2.Text = (chiffre1h)
                    Else
                        calcul.chiffre1.Text = (chiffre1h)
                        calcul.chiffre2.Text = (chiffre2b)
                    End If
                    calcul.signe1.Text = ("-")

                ElseIf operation = 3 Then

                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        calcul.chiffre1.Text = (chiffre2b)
                        calcul.chiffre2.Text = (chiffre1h)
                    Else
                        calcul.chiffre1.Text = (chiffre1h)
                        calcul.chiffre2.Text = (chiffre2b)
                    End If

                    calcul.signe1.Text = ("x")

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = (chiffre2b)
                        calcul.chiffre2.Text = (chiffre1h)
                    Else
                        calcul.chiffre1.Text = (chiffre1h)
                        calcul.chiffre2.Text = (chiffre2b)
                    End If
                    calcul.signe1.Text = (":")
                End If

                ' Row 2 depends on trd3, meaning the left neighbour matched with code 1 or 4.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = (chiffre3d)
                        calcul.chiffre4.Text = (chiffre1g)
                        calcul.signe2.Text = ("+")

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)
                        End If
                        calcul.signe2.Text = ("-")

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

                        End If
                        calcul.signe2.Text = ("x")

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

                        End If
                        calcul.signe2.Text = (":")

                    End If

                End If

                ' Row 3 depends on trh3, meaning the right neighbour matched with code 3 or 4.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = (chiffre4g)
                        calcul.chiffre6.Text = (chiffre1d)
                        calcul.signe3.Text = ("+")

                    ElseIf operation = 2 Then

                        ' The order is the same as elsewhere. For example, chiffre4g = 3 and
                        ' chiffre1d = 5 give "5 - 3", or "5 : 3" for division.
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = (chiffre4g)
                            calcul.chiffre6.Text = (chiffre1d)
                        Else
                            calcul.chiffre5.Text = (chiffre1d)
                            calcul.chiffre6.Text = (chiffre4g)
                        End If
                        calcul.signe3.Text = ("-")

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            calcul.chiffre5.Text = (chiffre4g)
                            calcul.chiffre6.Text = (chiffre1d)
                        Else
                            calcul.chiffre5.Text = (chiffre1d)
                            calcul.chiffre6.Text = (chiffre4g)
                        End If
                        calcul.signe3.Text = ("x")

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = (chiffre4g)
                            calcul.chiffre6.Text = (chiffre1d)
                        Else
                            calcul.chiffre5.Text = (chiffre1d)
                            calcul.chiffre6.Text = (chiffre4g)
                        End If
                        calcul.signe3.Text = (":")

                    End If

                End If

                ' Missing rows are shown as "/" and disabled, as in the other two windows.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = ("/")
                    calcul.chiffre4.Text = ("/")
                    calcul.resultat2.Text = ("/")
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = ("/")
                    calcul.chiffre6.Text = ("/")
                    calcul.resultat3.Text = ("/")
                    calcul.resultat3.Enabled = False
                End If

                ' The total box is closed only when neither side neighbour matched.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = ("/")
                    calcul.total.Enabled = False

                End If

                ' The prefix is applied only to rows that were filled, which keeps the "/"
                ' placeholders free of it.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = (nombrechiffre) & (" x")
                    calcul.m2.Text = (nombrechiffre) & (" x")

                    If trd3 = 1 Then
                        calcul.m3.Text = (nombrechiffre) & (" x")
                        calcul.m4.Text = (nombrechiffre) & (" x")
                    End If

                    If trh3 = 1 Then
                        calcul.m5.Text = (nombrechiffre) & (" x")
                        calcul.m6.Text = (nombrechiffre) & (" x")
                    End If
                End If
            End If
        End If
        ' If none of the three placements snapped, the piece goes back to triangle17_1's position.
        ' Placements that failed a check already returned there and exited before reaching this
        ' line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_2.Top = triangle17_1.Top
            triangle17_2.Left = triangle17_1.Left
        End If
        ' The counter rises by exactly one per accepted drop, whichever of the three placements
        ' succeeded. Rejected drops exit earlier and never reach this line.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If
    End Sub

End Class
