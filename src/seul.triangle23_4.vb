' Handles the mouse release on the triangle23_4 piece: a right click swaps it for triangle23_5,
' and any other release tests where the piece was dropped against the placed pieces in Panel1.
' Placement is tried in a fixed order. First it tries the piece as the right-hand neighbor of a
' placed piece, then as the left-hand neighbor, then directly below one. Only the first of these
' that fits snaps the piece and disables it. It then looks for the other two neighbors at exact
' pixel offsets. For each touching neighbor, an edge key built from that neighbor's name goes
' through couleur_triangle and chiffrage, and the resulting color decides whether the placement is
' accepted. The resulting number fills one arithmetic row in a new calculseul window. A wrong
' color or an overlap sends the piece back to triangle23_1's position and leaves early, while a
' completed placement adds one to compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button follows the 1 = left, 2 = right convention. Any other button value skips both Ifs
    ''' below and still runs the whole placement logic, without clearing _mouseDown.
    ''' </summary>
    Private Sub triangle23_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_4.MouseUpEvent
        ' The right button returns early. After triangle23_5 is swapped in, the placement checks
        ' below do not run against triangle23_4.
        If e.button = 2 Then
            triangle23_4.Visible = 0
            triangle23_5.Visible = 1
            ' BringToFront makes the newly shown triangle23_5 draw above any control that overlaps
            ' it in the same container.
            triangle23_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. A release by another non-right button leaves
            ' the flag as it was.
            _mouseDown = 0
        End If

        ' None of these nine flags is declared here, so they keep their values between calls.
        ' Clearing them on every drop stops an earlier placement from steering which branch runs
        ' or which form rows get filled. The trg flags record which of the three snap directions
        ' succeeded. The matching trd and trh flags record the second and third neighbors found in
        ' that direction.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the dropped piece's own three edge numbers, fixed for triangle23_4. chiffre1g
        ' is paired with a left neighbor's d edge, chiffre1d with a right neighbor's g edge, and
        ' chiffre1h with the b edge of the piece 53 px above.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 3
        ' First attempt: the piece goes to the right of a placed piece. Candidates are the names
        ' triangle1_1 to triangle61_5 with odd suffixes only, 183 names in all. For each name,
        ' every control in Panel1 is checked for a match, so a piece named outside these ranges is
        ' never a snap target. triangle23_4 has an even suffix, so it can never match itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece, because this handler
                        ' disables triangle23_4 when it snaps. The drop is considered only while
                        ' the piece's Top is above socle1.Top minus one triangle1_1 height. For
                        ' example, with socle1.Top = 500 and a height of 53, Top must be below
                        ' 447.
                        If ctrl.Enabled = 0 And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix.
                            ' "triangle12_3" therefore gives the key "coul12_3d", whose last
                            ' letter picks the d edge. couleur_triangle runs with couleur1 set,
                            ' and couleur is read right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 px in both axes of the point 30 px
                            ' right of the candidate. Example: candidate at Top 100, Left 200,
                            ' drop at Top 106, Left 235. The differences are 6 and 5, so the drop
                            ' is accepted and snaps to Top 100, Left 230.
                            If (triangle23_4.Top - ctrl.Top) <= 10 And (triangle23_4.Top - ctrl.Top) >= -10 And (triangle23_4.Left - (ctrl.Left + 30)) <= 10 And (triangle23_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colors 3 and 4 are accepted against a d edge. Color 4 is
                                ' accepted by every edge check in this handler, while 1, 2 and 3
                                ' each match only the b, g and d edges.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same edge key as couleur1, and chiffrage is
                                    ' called. The neighbor's edge number is then read from
                                    ' chiffred, before the next chiffrage call replaces it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies exact coordinates. The later neighbor and
                                    ' overlap scans compare with = rather than a tolerance, so
                                    ' they only work because of this snap.
                                    triangle23_4.Top = ctrl.Top
                                    triangle23_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle23_4 as placed. From then on it is a
                                    ' neighbor candidate for later drops and a hit in the overlap
                                    ' scan.
                                    triangle23_4.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A color mismatch inside the snap range returns the piece to
                                    ' triangle23_1's spot and leaves. This happens before Enabled
                                    ' is cleared, so nothing needs re-enabling, and no form opens
                                    ' and the counter does not change.
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbor on the far side is searched only after a snap. The scan uses exact
        ' equality, since triangle23_4 now sits on grid coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This matches a placed piece exactly 30 px to the right at the
                                ' same Top, on the side opposite the piece just snapped to. Its g
                                ' edge is the one that touches.
                                If (triangle23_4.Left + 30) = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                    ' A g edge accepts colors 2 and 4. The number read from
                                    ' chiffreg becomes the second row's first operand.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        ' This rejection comes after the snap has disabled the
                                        ' piece, so it must restore Enabled as well as Top and
                                        ' Left. Otherwise the piece would stay stuck in the
                                        ' starting area.
                                        triangle23_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a placed piece exactly 53 px above with the same Left, whose b edge
        ' touches. Example: if triangle23_4 snapped to Top 153, Left 200, the match needs Top 100,
        ' Left 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle23_4.Top - 53) = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                    ' A b edge accepts colors 1 and 4. Its number, read from
                                    ' chiffreb, feeds the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap scan runs even when nothing snapped. It looks for an even-suffixed placed
        ' piece at exactly the same Top and Left. The name test is needed because triangle23_4
        ' itself has an even suffix and is disabled after a snap, so without the test it would
        ' always reject itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                triangle23_4.Enabled = 1
                                triangle23_4.Top = triangle23_1.Top
                                triangle23_4.Left = triangle23_1.Left
                                triangle23_4.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The summary window opens only after a first-direction snap, with a new calculseul
        ' instance on each drop. It is shown first and filled afterwards. valide.Text and Timer2
        ' are set each time such a window opens.
        If trg1 = 1 Then
            Dim fenetrecalculseul As New calculseul
            fenetrecalculseul.Show()
            Timer2.Enabled = True
            valide.Text = 1
            ' operation selects the arithmetic: 1 +, 2 −, 3 ×, 4 :. Any other value leaves
            ' chiffre1, chiffre2 and signe1 untouched. Row one pairs the left neighbor's d number
            ' with the piece's own g number.
            If operation = 1 Then
                fenetrecalculseul.chiffre1.Text = chiffre2d
                fenetrecalculseul.chiffre2.Text = chiffre1g
                fenetrecalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the operand that compares greater is written
                ' first. Example: chiffre2d = 5 and chiffre1g = 8 gives "8 − 5". On a tie the Else
                ' branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    fenetrecalculseul.chiffre1.Text = chiffre2d
                    fenetrecalculseul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalculseul.chiffre1.Text = chiffre1g
                    fenetrecalculseul.chiffre2.Text = chiffre2d
                End If
                fenetrecalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 falls in [1, 3) and Int gives 1 or 2. That decides at random which
                ' factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetrecalculseul.chiffre1.Text = chiffre2d
                    fenetrecalculseul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalculseul.chiffre1.Text = chiffre1g
                    fenetrecalculseul.chiffre2.Text = chiffre2d
                End If
                fenetrecalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fenetrecalculseul.chiffre1.Text = chiffre2d
                    fenetrecalculseul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalculseul.chiffre1.Text = chiffre1g
                    fenetrecalculseul.chiffre2.Text = chiffre2d
                End If
                fenetrecalculseul.signe1.Text = ":"
            End If
            ' Row two is filled only when the right-hand neighbor was accepted. It pairs that
            ' neighbor's g number, chiffre3g, with the piece's own chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetrecalculseul.chiffre3.Text = chiffre3g
                    fenetrecalculseul.chiffre4.Text = chiffre1d
                    fenetrecalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalculseul.chiffre3.Text = chiffre3g
                        fenetrecalculseul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre3.Text = chiffre1d
                        fenetrecalculseul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalculseul.chiffre3.Text = chiffre3g
                        fenetrecalculseul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre3.Text = chiffre1d
                        fenetrecalculseul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalculseul.chiffre3.Text = chiffre3g
                        fenetrecalculseul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre3.Text = chiffre1d
                        fenetrecalculseul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalculseul.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when the piece above was accepted. It pairs that piece's b
            ' number, chiffre4b, with the piece's own chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetrecalculseul.chiffre5.Text = chiffre4b
                    fenetrecalculseul.chiffre6.Text = chiffre1h
                    fenetrecalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetrecalculseul.chiffre5.Text = chiffre4b
                        fenetrecalculseul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre5.Text = chiffre1h
                        fenetrecalculseul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalculseul.chiffre5.Text = chiffre4b
                        fenetrecalculseul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre5.Text = chiffre1h
                        fenetrecalculseul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetrecalculseul.chiffre5.Text = chiffre4b
                        fenetrecalculseul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre5.Text = chiffre1h
                        fenetrecalculseul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalculseul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbor turns its row into "/" placeholders and disables that row's
            ' result box. The total box is disabled only when both optional rows are missing,
            ' leaving row one alone.
            If trd1 = 0 Then
                fenetrecalculseul.chiffre3.Text = "/"
                fenetrecalculseul.chiffre4.Text = "/"
                fenetrecalculseul.resultat2.Text = "/"
                fenetrecalculseul.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                fenetrecalculseul.chiffre5.Text = "/"
                fenetrecalculseul.chiffre6.Text = "/"
                fenetrecalculseul.resultat3.Text = "/"
                fenetrecalculseul.resultat3.Enabled = 0
            End If
            If trd1 = 0 And trh1 = 0 Then
                fenetrecalculseul.total.Text = "/"
                fenetrecalculseul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, rows get the nombrechiffre & " x" prefix. m1 and m2
            ' always get it, and m3 to m6 get it only for rows that hold real operands.
            If chiffremultiple = 1 Then
                fenetrecalculseul.m1.Text = nombrechiffre & " x"
                fenetrecalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetrecalculseul.m3.Text = nombrechiffre & " x"
                    fenetrecalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetrecalculseul.m5.Text = nombrechiffre & " x"
                    fenetrecalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only if the first snapped nothing. It mirrors the first with sides
        ' swapped: triangle23_4 goes 30 px to the left of a placed piece and meets that piece's g
        ' edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point is 30 px left of the candidate. Example:
                                ' candidate at Top 100, Left 200, drop at Top 95, Left 178. The
                                ' differences are −5 and 8, so the piece snaps to Top 100, Left
                                ' 170.
                                If (triangle23_4.Top - ctrl.Top) <= 10 And (triangle23_4.Top - ctrl.Top) >= -10 And (triangle23_4.Left - (ctrl.Left - 30)) <= 10 And (triangle23_4.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_4.Top = ctrl.Top
                                        triangle23_4.Left = ctrl.Left - 30
                                        triangle23_4.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only on this left-side snap. Nothing in
                                        ' this handler reads it or clears it.
                                        gauche = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now to the left of its snap target, this looks for a placed piece
            ' exactly 30 px further left. That piece touches with its d edge, and colors 3 or 4
            ' are accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle23_4.Left - 30) = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The piece above is checked the same way as in the first attempt: 53 px up with the
            ' same Left, a b edge, and colors 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle23_4.Top - 53) = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as in the first attempt, needed here because this snap
            ' may also have landed on an occupied slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                    triangle23_4.Enabled = 1
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    triangle23_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this direction, row one pairs the right-hand target's g number, chiffre2g, with
            ' the piece's own d number. Row two pairs the left neighbor's d number with chiffre1g.
            ' Row three uses the piece above as before.
            If trg2 = 1 Then
                Dim fenetrecalculseul As New calculseul
                fenetrecalculseul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    fenetrecalculseul.chiffre1.Text = chiffre2g
                    fenetrecalculseul.chiffre2.Text = chiffre1d
                    fenetrecalculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As in the first attempt, subtraction and division put the operand that
                    ' compares greater first, and on a tie the piece's own chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        fenetrecalculseul.chiffre1.Text = chiffre2g
                        fenetrecalculseul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1d
                        fenetrecalculseul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same coin flip as before, giving 1 or 2, picks the factor order for
                    ' multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalculseul.chiffre1.Text = chiffre2g
                        fenetrecalculseul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1d
                        fenetrecalculseul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalculseul.chiffre1.Text = chiffre2g
                        fenetrecalculseul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1d
                        fenetrecalculseul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetrecalculseul.chiffre3.Text = chiffre3d
                        fenetrecalculseul.chiffre4.Text = chiffre1g
                        fenetrecalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetrecalculseul.chiffre5.Text = chiffre4b
                        fenetrecalculseul.chiffre6.Text = chiffre1h
                        fenetrecalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetrecalculseul.chiffre5.Text = chiffre4b
                            fenetrecalculseul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1h
                            fenetrecalculseul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalculseul.chiffre5.Text = chiffre4b
                            fenetrecalculseul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1h
                            fenetrecalculseul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetrecalculseul.chiffre5.Text = chiffre4b
                            fenetrecalculseul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1h
                            fenetrecalculseul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalculseul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled result boxes for missing neighbors, tested against
                ' this attempt's trd2 and trh2 flags.
                If trd2 = 0 Then
                    fenetrecalculseul.chiffre3.Text = "/"
                    fenetrecalculseul.chiffre4.Text = "/"
                    fenetrecalculseul.resultat2.Text = "/"
                    fenetrecalculseul.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    fenetrecalculseul.chiffre5.Text = "/"
                    fenetrecalculseul.chiffre6.Text = "/"
                    fenetrecalculseul.resultat3.Text = "/"
                    fenetrecalculseul.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetrecalculseul.total.Text = "/"
                    fenetrecalculseul.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    fenetrecalculseul.m1.Text = nombrechiffre & " x"
                    fenetrecalculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetrecalculseul.m3.Text = nombrechiffre & " x"
                        fenetrecalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetrecalculseul.m5.Text = nombrechiffre & " x"
                        fenetrecalculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third attempt, run only when neither side snap happened. triangle23_4 is placed directly
        ' below a placed piece and meets that piece's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical gap is measured against 53 px below the candidate.
                                ' Example: candidate at Top 100, Left 200, drop at Top 160, Left
                                ' 195. Then (160 − 100) − 53 = 7 and the Left difference is −5, so
                                ' the piece snaps to Top 153, Left 200.
                                If (triangle23_4.Top - ctrl.Top) - 53 <= 10 And (triangle23_4.Top - ctrl.Top) - 53 >= -10 And (triangle23_4.Left - ctrl.Left) <= 10 And (triangle23_4.Left - ctrl.Left) >= -10 Then
                                    ' Only colors 1 and 4 are accepted for this b edge. The number
                                    ' read from chiffreb becomes row one's first operand,
                                    ' chiffre2b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle23_4.Top = ctrl.Top + 53
                                        triangle23_4.Left = ctrl.Left
                                        triangle23_4.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the piece is below its target, this looks for a left neighbor exactly 30 px
            ' away at the same Top, using its d edge and colors 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle23_4.Left - 30) = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a right neighbor exactly 30 px away at the same Top, using its g edge
            ' and colors 2 or 4. Despite its name, trh3 flags this right-hand neighbor, and the
            ' number goes into chiffre4g rather than chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle23_4.Left + 30) = ctrl3.Left And triangle23_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same exact-position overlap rejection, applied to the below-snap position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                    triangle23_4.Enabled = 1
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    triangle23_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for this direction: the piece above's b number with chiffre1h, the left
            ' neighbor's d number with chiffre1g, and the right neighbor's g number with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim fenetrecalculseul As New calculseul
                fenetrecalculseul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    fenetrecalculseul.chiffre1.Text = chiffre2b
                    fenetrecalculseul.chiffre2.Text = chiffre1h
                    fenetrecalculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetrecalculseul.chiffre1.Text = chiffre2b
                        fenetrecalculseul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1h
                        fenetrecalculseul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalculseul.chiffre1.Text = chiffre2b
                        fenetrecalculseul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1h
                        fenetrecalculseul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetrecalculseul.chiffre1.Text = chiffre2b
                        fenetrecalculseul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalculseul.chiffre1.Text = chiffre1h
                        fenetrecalculseul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetrecalculseul.chiffre3.Text = chiffre3d
                        fenetrecalculseul.chiffre4.Text = chiffre1g
                        fenetrecalculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalculseul.chiffre3.Text = chiffre3d
                            fenetrecalculseul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalculseul.chiffre3.Text = chiffre1g
                            fenetrecalculseul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalculseul.signe2.Text = ":"
                    End If
                End If
                ' Row three here uses chiffre4g and chiffre1d, unlike the first two attempts,
                ' which used chiffre4b and chiffre1h.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetrecalculseul.chiffre5.Text = chiffre4g
                        fenetrecalculseul.chiffre6.Text = chiffre1d
                        fenetrecalculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetrecalculseul.chiffre5.Text = chiffre4g
                            fenetrecalculseul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1d
                            fenetrecalculseul.chiffre6.Text = chiffre4g
                        End If
                        fenetrecalculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalculseul.chiffre5.Text = chiffre4g
                            fenetrecalculseul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1d
                            fenetrecalculseul.chiffre6.Text = chiffre4g
                        End If
                        fenetrecalculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetrecalculseul.chiffre5.Text = chiffre4g
                            fenetrecalculseul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalculseul.chiffre5.Text = chiffre1d
                            fenetrecalculseul.chiffre6.Text = chiffre4g
                        End If
                        fenetrecalculseul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes follow this attempt's trd3 and trh3 flags.
                If trd3 = 0 Then
                    fenetrecalculseul.chiffre3.Text = "/"
                    fenetrecalculseul.chiffre4.Text = "/"
                    fenetrecalculseul.resultat2.Text = "/"
                    fenetrecalculseul.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    fenetrecalculseul.chiffre5.Text = "/"
                    fenetrecalculseul.chiffre6.Text = "/"
                    fenetrecalculseul.resultat3.Text = "/"
                    fenetrecalculseul.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetrecalculseul.total.Text = "/"
                    fenetrecalculseul.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    fenetrecalculseul.m1.Text = nombrechiffre & " x"
                    fenetrecalculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetrecalculseul.m3.Text = nombrechiffre & " x"
                        fenetrecalculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetrecalculseul.m5.Text = nombrechiffre & " x"
                        fenetrecalculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' This runs when no attempt snapped, because the drop was too low, outside every tolerance
        ' window, or not near any placed piece. The piece then goes back to triangle23_1's
        ' position, and Enabled is left alone since it was never cleared.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_4.Top = triangle23_1.Top
            triangle23_4.Left = triangle23_1.Left
        End If
        ' The counter grows only when a placement completes. Every rejection leaves through Exit
        ' Sub earlier, so neither a rejected drop nor a right click is counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
