' Handles the release of the dragged piece triangle6_4 on the board. A right click swaps it for
' triangle6_5; otherwise the piece is tested against placed triangles in Panel1. Three placements
' are tried in turn, each only if the earlier ones found no match: to the right of a placed
' triangle, to its left, then directly below it. A match snaps and disables the piece, checks the
' neighbours it now touches, rejects an overlap, and opens a calculseul window with one operation
' per matched edge. Form fields carry the flags, the digits and the results of couleur_triangle
' and chiffrage between these steps.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    'lorsque l'on relache la souris, pour call des operations tout en prenant soins à verifier si:
    'la pièce est bien positionnée par rapport à celle en place
    Private Sub triangle6_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_4.MouseUpEvent
        ' In these button codes 2 is the right button. It hides this piece and shows triangle6_5
        ' in its place, brought to the front so it draws above overlapping controls. Nothing is
        ' snapped, opened or counted on this path.
        If e.button = 2 Then
            triangle6_4.Visible = False
            triangle6_5.Visible = True
            triangle6_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button except 2 leaves it as it was and
        ' still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags start at Nothing on every release, so a flag still at Nothing later means
        ' that test found no match during this release. The trailing digit 1, 2 or 3 tells which
        ' of the three placement attempts sets it.
        trg1 = Nothing
        trd1 = Nothing
        trh1 = Nothing
        trg2 = Nothing
        trd2 = Nothing
        trh2 = Nothing
        trg3 = Nothing
        trd3 = Nothing
        trh3 = Nothing
        ' These are fixed digits for this piece's own edges. chiffre1g (8) is paired with a
        ' neighbour on its left, chiffre1d (8) with a neighbour on its right, and chiffre1h (5)
        ' with the triangle directly above.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 5
        ' First attempt: build the names triangle1_1 to triangle61_5 with odd suffixes only (1, 3,
        ' 5) and look each one up in Panel1 by name. A name with no control matches nothing. The
        ' whole panel is walked once per name, so this makes 183 passes over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles count, which is the state this handler leaves
                        ' triangle6_4 in after a snap. The piece must also be released higher than
                        ' socle1.Top minus one triangle1_1.Height, so a release that low skips
                        ' this attempt.
                        If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix and keeps
                            ' the rest. For example, triangle12_3 gives "12_3", so couleur1
                            ' becomes "coul12_3d", keyed on the right-hand side of that placed
                            ' triangle. The check below then reads couleur after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The tolerance is 10 pixels each way around the spot 30 px right of
                            ' ctrl. For ctrl at Left 100, Top 200 and a release at Left 135, Top
                            ' 195: 135 - 130 = 5 and 195 - 200 = -5, both in range, so it snaps. A
                            ' release at Left 141 gives 11 and misses.
                            If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left + 30) <= 10 And triangle6_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colours 3 and 4 are accepted on this edge. The snap puts the
                                ' piece exactly at ctrl.Top and ctrl.Left + 30, and the
                                ' exact-equality neighbour checks below depend on that position.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1 before chiffrage is
                                    ' called, and chiffred is then read into chiffre2d. That value
                                    ' is the neighbour's digit for row 1 of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle6_4.Top = ctrl.Top
                                    triangle6_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop keeps scanning
                                    ' after a snap, so later names are tested against the snapped
                                    ' position rather than the release point.
                                    triangle6_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle6_1's
                                    ' position and leaves the whole handler, so no window opens
                                    ' and the counter is not touched.
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This check runs only after the first attempt snapped. It looks for a placed triangle
        ' exactly 30 px to the right at the same Top. Exact equality is used because the piece now
        ' sits on a position taken from a placed triangle, not from the mouse.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side is read (key ending in "g") because it
                                ' faces this piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle6_4.Left + 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                    ' Colours 2 and 4 are accepted here. On a match, chiffreg goes
                                    ' to chiffre3g and trd1 is set, which fills row 2 of the
                                    ' window later.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on this edge undoes the snap: the piece goes
                                        ' back to triangle6_1's position, and Enabled is restored
                                        ' because the first attempt disabled it.
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third check of the first attempt: a placed triangle whose Top is exactly 53 px higher
        ' and whose Left is equal. Its bottom side ("b") is read with colours 1 or 4, which gives
        ' chiffre4b and trh1 for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' 53 px is the vertical step this handler uses between a piece and
                                ' the one above it. The below placement adds the same offset when
                                ' it snaps.
                                If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        triangle6_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap check covers even-suffixed names (_2, _4, _6), which the odd scans never
        ' look at. It runs whether or not the first attempt snapped, so a release exactly on a
        ' placed even piece also sends triangle6_4 back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Its own name is excluded because triangle6_4 has an even suffix and,
                            ' once disabled, would otherwise match itself.
                            If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                ' An overlap reverts and re-enables the piece, then exits before
                                ' the window and the counter, even if flags were already set.
                                ' Those flags are cleared again on the next release.
                                triangle6_4.Enabled = True
                                triangle6_4.Top = triangle6_1.Top
                                triangle6_4.Left = triangle6_1.Left
                                triangle6_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A fresh calculseul window is created and shown for each successful placement, and its
        ' labels are filled afterwards. Row 1 always pairs chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calculseul2 As New calculseul
            calculseul2.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves row 1's operands and sign unset.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, chiffre2d 3 and
                ' chiffre1g 8 show as 8 - 3. On a tie the else branch puts chiffre1g first, which
                ' reads the same.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 * Rnd + 1 is in
                ' [1, 3) and Int gives 1 or 2 with equal odds, which decides which operand is
                ' shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, larger first, so 8 and 4 show as
                ' 8 : 4.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left digit chiffre3g with chiffre1d under the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the triangle above matched. It pairs its bottom digit
            ' chiffre4b with chiffre1h.
            If trh1 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' A row with no matching neighbour gets "/" in both operands and in its result box.
            ' The result box is also disabled, so nothing can be entered there.
            If trd1 = Nothing Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = Nothing Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is blanked with "/" and disabled as well. With
            ' at least one extra row it stays available.
            If trd1 = Nothing And trh1 = Nothing Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels get nombrechiffre followed by " x". m1 and
            ' m2 are always set; the labels for rows 2 and 3 are set only when those rows are
            ' filled, so "/" rows keep theirs unchanged.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only if the first snapped nothing. It uses the same scan, but the
        ' target spot is 30 px left of ctrl, so the piece sits to the left of a placed triangle.
        ' The placed triangle's left side "g" is read, with colours 2 or 4 accepted.
        If trg1 = Nothing Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The height limit above socle1 applies again, so a low release skips
                            ' this attempt too.
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' For example, with ctrl at Left 100 the target Left is 70. A
                                ' release from Left 60 to 80, and within 10 px of ctrl.Top, snaps.
                                If triangle6_4.Top - ctrl.Top <= 10 And triangle6_4.Top - ctrl.Top >= -10 And triangle6_4.Left - (ctrl.Left - 30) <= 10 And triangle6_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is the neighbour's digit for row 1, paired
                                        ' with chiffre1d. gauche is set to 1 as well but is not
                                        ' read in this handler.
                                        chiffre2g = chiffreg
                                        triangle6_4.Top = ctrl.Top
                                        triangle6_4.Left = ctrl.Left - 30
                                        triangle6_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A wrong colour here behaves as in the first attempt: the
                                        ' piece goes back to triangle6_1's position and the
                                        ' handler exits.
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This neighbour must be exactly 30 px to the left at the same Top. It is read on its
            ' right side "d" with colours 3 or 4, giving chiffre3d and trd2 for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This above-neighbour check matches the first attempt's. It reuses chiffre4b but sets
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle6_4.Top - 53 = ctrl3.Top And triangle6_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same even-suffix overlap check, now against the left-of position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the left-of placement: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Blanking works as in the first window, keyed on trd2 and trh2.
                If trd2 = Nothing Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = Nothing Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = Nothing And trh2 = Nothing Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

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


        ' Third attempt, only when neither side placement snapped. The piece goes directly below a
        ' placed triangle, at ctrl.Top + 53 and the same Left. The placed triangle's bottom "b" is
        ' read, with colours 1 or 4 accepted.
        If trg1 = Nothing And trg2 = Nothing Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit above socle1 applies, so a low release skips
                            ' the below placement as well.
                            If ctrl.Enabled = False And triangle6_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The 53 px step is subtracted before the ±10 tolerance is
                                ' applied. For example, ctrl.Top 200 and a release at Top 258 give
                                ' 258 - 200 - 53 = 5, which snaps the piece to Top 253.
                                If triangle6_4.Top - ctrl.Top - 53 <= 10 And triangle6_4.Top - ctrl.Top - 53 >= -10 And triangle6_4.Left - ctrl.Left <= 10 And triangle6_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle6_4.Top = ctrl.Top + 53
                                        triangle6_4.Left = ctrl.Left
                                        triangle6_4.Enabled = False
                                        ' trg3 marks the below placement. The neighbour checks
                                        ' that follow use the snapped Top, which is exactly
                                        ' ctrl.Top + 53.
                                        trg3 = 1
                                    Else
                                        triangle6_4.Top = triangle6_1.Top
                                        triangle6_4.Left = triangle6_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This neighbour must be exactly 30 px to the left. It is read on its "d" side with
            ' colours 3 or 4, which gives chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_4.Left - 30 = ctrl2.Left And triangle6_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This neighbour must be exactly 30 px to the right. It is read on its "g" side with
            ' colours 2 or 4, which gives chiffre4g and trh3. There is no above check here,
            ' because the triangle above is the one the piece snapped to.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle6_4.Left + 30 = ctrl3.Left And triangle6_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle6_4.Top = triangle6_1.Top
                                            triangle6_4.Left = triangle6_1.Left
                                            triangle6_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_4.Top = ctrl4.Top And triangle6_4.Left = ctrl4.Left And ctrl4.Name <> "triangle6_4" Then
                                    triangle6_4.Enabled = True
                                    triangle6_4.Top = triangle6_1.Top
                                    triangle6_4.Left = triangle6_1.Left
                                    triangle6_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for the below placement: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2b
                    calculseul2.chiffre2.Text = chiffre1h
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul2.chiffre1.Text = chiffre2b
                        calculseul2.chiffre2.Text = chiffre1h
                    Else
                        calculseul2.chiffre1.Text = chiffre1h
                        calculseul2.chiffre2.Text = chiffre2b
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4g
                        calculseul2.chiffre6.Text = chiffre1d
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul2.chiffre5.Text = chiffre4g
                            calculseul2.chiffre6.Text = chiffre1d
                        Else
                            calculseul2.chiffre5.Text = chiffre1d
                            calculseul2.chiffre6.Text = chiffre4g
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' The unmatched rows are blanked and disabled as before, here keyed on trd3 and
                ' trh3.
                If trd3 = Nothing Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh3 = Nothing Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd3 = Nothing And trh3 = Nothing Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No attempt snapped anything, so the piece returns to triangle6_1's position without
        ' opening a window.
        If trg1 = Nothing And trg2 = Nothing And trg3 = Nothing Then
            triangle6_4.Top = triangle6_1.Top
            triangle6_4.Left = triangle6_1.Left
        End If

        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. A
        ' rejected release exits earlier and never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
