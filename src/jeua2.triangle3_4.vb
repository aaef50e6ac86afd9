' Handles the release of the draggable tile triangle3_4 on Panel1. A right-button release swaps it
' for triangle3_5. A left-button release tries to snap it next to an already placed (disabled)
' tile whose name suffix is odd, trying three anchor positions in a fixed order: to the right of,
' to the left of, then below such a tile. Each edge is accepted by colour through couleur_triangle
' and read as a number through chiffrage, and both calls pass data through shared form fields.
' After a snap, the tile's other two edges are checked against exact neighbours, overlap with
' placed even-suffix tiles is refused, and a calculseul form opens with one operation per matched
' edge pair. A refused drop sends the tile back to triangle3_1's spot, and a successful one raises
' the placed-tile counter.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle3_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_4.MouseUpEvent
        ' Each calculseul variable belongs to one anchor attempt (right, left, below). At most one
        ' of them is created per release, because each later attempt runs only when the earlier
        ' ones found no anchor.
        Dim instance As calculseul
        Dim instance2 As calculseul
        Dim instance3 As calculseul
        ' The right-button test leaves the handler, so a right-button release runs no snap check
        ' below on the tile that has just been hidden.
        If (e.button = 2) Then
            triangle3_4.Visible = False
            triangle3_5.Visible = True
            triangle3_5.BringToFront()
            Exit Sub
        End If
        ' A left release clears the drag flag. Any other button that is not the right button falls
        ' through to the snap logic with the flag untouched.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' The nine flags record which edges matched in this release. The trg flags mean the tile
        ' was anchored by attempt 1, 2 or 3; the trd and trh flags mean a second and a third edge
        ' matched in that attempt. They must start at 0 because later branches and the counter
        ' update test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this tile. chiffre1g faces a neighbour 30 px to the left,
        ' chiffre1d faces one 30 px to the right, and chiffre1h faces one 53 px above. Each is
        ' paired with the facing edge value of the neighbour in the calculseul form.
        chiffre1g = 6
        chiffre1d = 7
        chiffre1h = 1
        a = 1
        ' Attempt 1 checks whether the tile sits right of a placed tile. Names are built for rows
        ' 1 to 61 and odd suffixes 1, 3 and 5, so 183 names are each compared against every
        ' control in Panel1.
        Do While a <= 61
            b = 1
            Do While b <= 5
                ' The name pattern is triangle, then the row, an underscore and the suffix, for
                ' example "triangle12_3". A control is found only when its Name matches exactly.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles, which are disabled, can anchor. A drop whose top is
                        ' not at least one tile height above socle1's top never anchors and falls
                        ' back to triangle3_1's spot in the final check.
                        If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the row and suffix, so "triangle12_3" gives "coul12_3d", the key for
                            ' that tile's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested after
                            ' it, so the call has to leave couleur set for this edge.
                            couleur_triangle()
                            ' Tolerance is 10 px either way around the spot 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200 and drop at Left 137,
                            ' Top 195 gives offsets 7 and -5, so the tile snaps to Left 130, Top
                            ' 200.
                            If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left + 30) <= 10 And triangle3_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge is accepted for colour 2 or 4. Any other
                                ' colour rejects the drop at once and leaves the handler without
                                ' touching the counter.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same edge key that was used for the colour
                                    ' lookup. chiffrage is then expected to leave that edge's
                                    ' number in chiffred, which is copied before any later call
                                    ' can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle3_4.Top = ctrl.Top
                                    triangle3_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same test
                                    ' other tiles' handlers use when looking for anchors.
                                    triangle3_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle3_1's
                                    ' position. It was not disabled yet in this stage, so Enabled
                                    ' is left as it is.
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' Stepping by 2 keeps the scan to odd suffixes; even-suffix tiles are checked
                ' separately for overlap only.
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' Second edge of attempt 1: a placed odd tile exactly 30 px to the right at the same Top.
        ' Exact equality works because the tile has just been snapped to whole anchor coordinates.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 1
                Do While d <= 5
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This neighbour's g edge faces this tile's right edge, so the key
                                ' ends in "g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_4.Left + 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is accepted for a g edge. A mismatch undoes
                                    ' the whole placement, including the snap made by the anchor
                                    ' stage.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        ' Re-enabling is needed here because the anchor stage
                                        ' already disabled the tile. Without it, a rejected tile
                                        ' would stay locked as if placed.
                                        triangle3_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        ' Third edge of attempt 1: a placed odd tile exactly 53 px above at the same Left, whose b
        ' edge faces this tile's top.
        If trg1 = 1 Then
            f = 1
            Do While f <= 61
                g = 1
                Do While g <= 5
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                    ' Colour 1 or 4 is accepted for a b edge. Across the three
                                    ' edge kinds, only colour 4 is accepted everywhere.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in the third
                                        ' row of the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left
                                        triangle3_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop
        End If

        ' Overlap check over even suffixes 2, 4 and 6. It runs even when no anchor was found, and
        ' it rejects a spot that exactly matches a placed even tile.
        h = 1
        Do While h <= 61
            i = 2
            Do While i <= 6
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from colliding with itself, since it is
                            ' disabled and shares its own coordinates after a snap.
                            If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                triangle3_4.Enabled = True
                                triangle3_4.Top = triangle3_1.Top
                                triangle3_4.Left = triangle3_1.Left
                                triangle3_4.Enabled = True

                                ' Leaving here skips the form and the counter, so a rejected
                                ' overlap counts as no move.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop
            h = h + 1
        Loop

        ' The form is built only after every edge check and the overlap check have passed, so no
        ' calculseul window opens for a placement that is later rejected.
        If trg1 = 1 Then
            instance = New calculseul()
            instance.Show()
            ' The operation code picks the sign: 1 is "+", 2 is "-", 3 is "x", and 4 is ":". Any
            ' other value fills no first row, while the later "/" markers still apply.
            If operation = 1 Then
                instance.chiffre1.Text = chiffre2d
                instance.chiffre2.Text = chiffre1g
                instance.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first. With chiffre2d 3 and chiffre1g 6, the row
                ' reads 6 - 3. On a tie the else branch runs, which gives the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    instance.chiffre1.Text = chiffre2d
                    instance.chiffre2.Text = chiffre1g
                Else
                    instance.chiffre1.Text = chiffre1g
                    instance.chiffre2.Text = chiffre2d
                End If
                instance.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds the generator again before each draw, so the operand order
                ' changes between releases.
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or 2, each
                ' about half the time. This chooses which operand is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    instance.chiffre1.Text = chiffre2d
                    instance.chiffre2.Text = chiffre1g
                Else
                    instance.chiffre1.Text = chiffre1g
                    instance.chiffre2.Text = chiffre2d
                End If
                instance.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so for 6 and 3 the row reads 6 : 3.
                If chiffre2d > chiffre1g Then
                    instance.chiffre1.Text = chiffre2d
                    instance.chiffre2.Text = chiffre1g
                Else
                    instance.chiffre1.Text = chiffre1g
                    instance.chiffre2.Text = chiffre2d
                End If
                instance.signe1.Text = ":"
            End If

            ' The second row is filled only when the right-hand neighbour matched. Otherwise the
            ' "/" block below marks it unused.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The row pairs the neighbour's g value with this tile's right edge value 7.
                    instance.chiffre3.Text = chiffre3g
                    instance.chiffre4.Text = chiffre1d
                    instance.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        instance.chiffre3.Text = chiffre3g
                        instance.chiffre4.Text = chiffre1d
                    Else
                        instance.chiffre3.Text = chiffre1d
                        instance.chiffre4.Text = chiffre3g
                    End If
                    instance.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        instance.chiffre3.Text = chiffre3g
                        instance.chiffre4.Text = chiffre1d
                    Else
                        instance.chiffre3.Text = chiffre1d
                        instance.chiffre4.Text = chiffre3g
                    End If
                    instance.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        instance.chiffre3.Text = chiffre3g
                        instance.chiffre4.Text = chiffre1d
                    Else
                        instance.chiffre3.Text = chiffre1d
                        instance.chiffre4.Text = chiffre3g
                    End If
                    instance.signe2.Text = ":"
                End If
            End If

            ' The third row follows the same ordering rules, using the neighbour above and this
            ' tile's top value 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    instance.chiffre5.Text = chiffre4b
                    instance.chiffre6.Text = chiffre1h
                    instance.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        instance.chiffre5.Text = chiffre4b
                        instance.chiffre6.Text = chiffre1h
                    Else
                        instance.chiffre5.Text = chiffre1h
                        instance.chiffre6.Text = chiffre4b
                    End If
                    instance.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        instance.chiffre5.Text = chiffre4b
                        instance.chiffre6.Text = chiffre1h
                    Else
                        instance.chiffre5.Text = chiffre1h
                        instance.chiffre6.Text = chiffre4b
                    End If
                    instance.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        instance.chiffre5.Text = chiffre4b
                        instance.chiffre6.Text = chiffre1h
                    Else
                        instance.chiffre5.Text = chiffre1h
                        instance.chiffre6.Text = chiffre4b
                    End If
                    instance.signe3.Text = ":"
                End If
            End If
            ' An unmatched edge shows "/" and disables its result box, so only the rows that
            ' really matched can be answered.
            If trd1 = 0 Then
                instance.chiffre3.Text = "/"
                instance.chiffre4.Text = "/"
                instance.resultat2.Text = "/"
                instance.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                instance.chiffre5.Text = "/"
                instance.chiffre6.Text = "/"
                instance.resultat3.Text = "/"
                instance.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are unused, so a single operation
            ' has no total box.
            If trd1 = 0 And trh1 = 0 Then
                instance.total.Text = "/"
                instance.total.Enabled = False
            End If

            ' With chiffremultiple set to 1, each active operand label gets the nombrechiffre
            ' prefix followed by " x". The first row always has it, and rows 2 and 3 only when
            ' their edge matched.
            If chiffremultiple = 1 Then
                instance.m1.Text = nombrechiffre & " x"
                instance.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    instance.m3.Text = nombrechiffre & " x"
                    instance.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    instance.m5.Text = nombrechiffre & " x"
                    instance.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when attempt 1 found no right-of anchor. It tries placing the tile
        ' 30 px left of a placed odd tile.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor sits to the right, so its g edge faces this tile's
                                ' right edge, whose value is chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 px tolerance around the spot 30 px left of the anchor.
                                ' Example: anchor at Left 100 and drop at Left 64 gives an offset
                                ' of -6, so the tile snaps to Left 70.
                                If triangle3_4.Top - ctrl.Top <= 10 And triangle3_4.Top - ctrl.Top >= -10 And triangle3_4.Left - (ctrl.Left - 30) <= 10 And triangle3_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colour 3 or 4 is required for the anchor's g edge, matching
                                    ' the rule used for g edges in attempt 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_4.Top = ctrl.Top
                                        triangle3_4.Left = ctrl.Left - 30
                                        triangle3_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, marking that the
                                        ' tile was anchored on its right side.
                                        gauche = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' The second edge of attempt 2 is a placed neighbour exactly 30 px to the left, whose
            ' d edge faces this tile's left edge.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g (value 6).
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' The top edge is checked the same way as in attempt 1 and also writes chiffre4b. Only
            ' one attempt runs per release, so the shared field is not read stale.
            If trg2 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_4.Top - 53 = ctrl3.Top And triangle3_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' The same exact-position overlap check is repeated inside this attempt, because the
            ' tile may just have been moved by the left-of snap.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Row layout for attempt 2: row 1 pairs chiffre2g with 7, row 2 pairs chiffre3d with
            ' 6, and row 3 pairs chiffre4b with 1.
            If trg2 = 1 Then
                instance2 = New calculseul()
                instance2.Show()
                If operation = 1 Then
                    instance2.chiffre1.Text = chiffre2g
                    instance2.chiffre2.Text = chiffre1d
                    instance2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger-first rule applies here too. With chiffre2g 9 and chiffre1d 7,
                    ' the row reads 9 - 7.
                    If chiffre2g > chiffre1d Then
                        instance2.chiffre1.Text = chiffre2g
                        instance2.chiffre2.Text = chiffre1d
                    Else
                        instance2.chiffre1.Text = chiffre1d
                        instance2.chiffre2.Text = chiffre2g
                    End If
                    instance2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        instance2.chiffre1.Text = chiffre2g
                        instance2.chiffre2.Text = chiffre1d
                    Else
                        instance2.chiffre1.Text = chiffre1d
                        instance2.chiffre2.Text = chiffre2g
                    End If
                    instance2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        instance2.chiffre1.Text = chiffre2g
                        instance2.chiffre2.Text = chiffre1d
                    Else
                        instance2.chiffre1.Text = chiffre1d
                        instance2.chiffre2.Text = chiffre2g
                    End If
                    instance2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour matched, and row 3 only when the
                ' tile above matched. Otherwise they get the "/" markers below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        instance2.chiffre3.Text = chiffre3d
                        instance2.chiffre4.Text = chiffre1g
                        instance2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            instance2.chiffre3.Text = chiffre3d
                            instance2.chiffre4.Text = chiffre1g
                        Else
                            instance2.chiffre3.Text = chiffre1g
                            instance2.chiffre4.Text = chiffre3d
                        End If
                        instance2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instance2.chiffre3.Text = chiffre3d
                            instance2.chiffre4.Text = chiffre1g
                        Else
                            instance2.chiffre3.Text = chiffre1g
                            instance2.chiffre4.Text = chiffre3d
                        End If
                        instance2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            instance2.chiffre3.Text = chiffre3d
                            instance2.chiffre4.Text = chiffre1g
                        Else
                            instance2.chiffre3.Text = chiffre1g
                            instance2.chiffre4.Text = chiffre3d
                        End If
                        instance2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        instance2.chiffre5.Text = chiffre4b
                        instance2.chiffre6.Text = chiffre1h
                        instance2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            instance2.chiffre5.Text = chiffre4b
                            instance2.chiffre6.Text = chiffre1h
                        Else
                            instance2.chiffre5.Text = chiffre1h
                            instance2.chiffre6.Text = chiffre4b
                        End If
                        instance2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instance2.chiffre5.Text = chiffre4b
                            instance2.chiffre6.Text = chiffre1h
                        Else
                            instance2.chiffre5.Text = chiffre1h
                            instance2.chiffre6.Text = chiffre4b
                        End If
                        instance2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            instance2.chiffre5.Text = chiffre4b
                            instance2.chiffre6.Text = chiffre1h
                        Else
                            instance2.chiffre5.Text = chiffre1h
                            instance2.chiffre6.Text = chiffre4b
                        End If
                        instance2.signe3.Text = ":"
                    End If
                End If
                ' The "/" markers and disabled result boxes follow the same rules as in attempt 1,
                ' using this attempt's own flags.
                If trd2 = 0 Then
                    instance2.chiffre3.Text = "/"
                    instance2.chiffre4.Text = "/"
                    instance2.resultat2.Text = "/"
                    instance2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    instance2.chiffre5.Text = "/"
                    instance2.chiffre6.Text = "/"
                    instance2.resultat3.Text = "/"
                    instance2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    instance2.total.Text = "/"
                    instance2.total.Enabled = False
                End If
                ' The operand prefixes follow the same rule as in attempt 1, but use trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    instance2.m1.Text = nombrechiffre & " x"
                    instance2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        instance2.m3.Text = nombrechiffre & " x"
                        instance2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        instance2.m5.Text = nombrechiffre & " x"
                        instance2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Attempt 3 runs only when neither side anchor was found. It tries placing the tile
        ' directly below a placed odd tile.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 1
                Do While b <= 5
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The socle test again limits anchoring to drops above the base area.
                            If ctrl.Enabled = False And triangle3_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b edge faces this tile's top edge, whose value is
                                ' chiffre1h.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor, with 10 px tolerance.
                                ' Example: anchor at Top 200, Left 100 and drop at Top 258, Left
                                ' 95 gives offsets 5 and -5, so the tile snaps to Top 253, Left
                                ' 100.
                                If triangle3_4.Top - ctrl.Top - 53 <= 10 And triangle3_4.Top - ctrl.Top - 53 >= -10 And triangle3_4.Left - ctrl.Left <= 10 And triangle3_4.Left - ctrl.Left >= -10 Then
                                    ' Colour 1 or 4 is required for the anchor's b edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle3_4.Top = ctrl.Top + 53
                                        triangle3_4.Left = ctrl.Left
                                        triangle3_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_4.Top = triangle3_1.Top
                                        triangle3_4.Left = triangle3_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' Side edges are checked after the drop below. The tile's left edge meets a
            ' neighbour's d edge 30 px to the left, and its right edge meets a neighbour's g edge
            ' 30 px to the right.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 1
                    Do While d <= 5
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' An exact match is needed here, because both coordinates were
                                    ' just copied from the anchor.
                                    If triangle3_4.Left - 30 = ctrl2.Left And triangle3_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' In this attempt trh3 marks the right-hand neighbour rather than a tile above,
            ' because the anchor already covers the top edge.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 1
                    Do While g <= 5
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_4.Left + 30 = ctrl3.Left And triangle3_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is later paired with chiffre1d (value 7)
                                            ' in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_4.Top = triangle3_1.Top
                                            triangle3_4.Left = triangle3_1.Left
                                            triangle3_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' The overlap check is repeated after the below-snap. A match resets the tile and
            ' re-enables it, since the snap had disabled it.
            h = 1
            Do While h <= 61
                i = 2
                Do While i <= 6
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_4.Top = ctrl4.Top And triangle3_4.Left = ctrl4.Left And ctrl4.Name <> "triangle3_4" Then
                                    triangle3_4.Enabled = True
                                    triangle3_4.Top = triangle3_1.Top
                                    triangle3_4.Left = triangle3_1.Left
                                    triangle3_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop
                h = h + 1
            Loop
            ' Row layout for attempt 3: row 1 pairs chiffre2b with 1, row 2 pairs chiffre3d with
            ' 6, and row 3 pairs chiffre4g with 7.
            If trg3 = 1 Then
                instance3 = New calculseul()
                instance3.Show()
                If operation = 1 Then
                    instance3.chiffre1.Text = chiffre2b
                    instance3.chiffre2.Text = chiffre1h
                    instance3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division keep the larger number first. With chiffre2b 4 and
                    ' chiffre1h 1, the row reads 4 - 1.
                    If chiffre2b > chiffre1h Then
                        instance3.chiffre1.Text = chiffre2b
                        instance3.chiffre2.Text = chiffre1h
                    Else
                        instance3.chiffre1.Text = chiffre1h
                        instance3.chiffre2.Text = chiffre2b
                    End If
                    instance3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        instance3.chiffre1.Text = chiffre2b
                        instance3.chiffre2.Text = chiffre1h
                    Else
                        instance3.chiffre1.Text = chiffre1h
                        instance3.chiffre2.Text = chiffre2b
                    End If
                    instance3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        instance3.chiffre1.Text = chiffre2b
                        instance3.chiffre2.Text = chiffre1h
                    Else
                        instance3.chiffre1.Text = chiffre1h
                        instance3.chiffre2.Text = chiffre2b
                    End If
                    instance3.signe1.Text = ":"
                End If

                ' Row 2 uses the left neighbour's value in the same way as in attempt 2, under
                ' this attempt's flag.
                If trd3 = 1 Then
                    If operation = 1 Then
                        instance3.chiffre3.Text = chiffre3d
                        instance3.chiffre4.Text = chiffre1g
                        instance3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            instance3.chiffre3.Text = chiffre3d
                            instance3.chiffre4.Text = chiffre1g
                        Else
                            instance3.chiffre3.Text = chiffre1g
                            instance3.chiffre4.Text = chiffre3d
                        End If
                        instance3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instance3.chiffre3.Text = chiffre3d
                            instance3.chiffre4.Text = chiffre1g
                        Else
                            instance3.chiffre3.Text = chiffre1g
                            instance3.chiffre4.Text = chiffre3d
                        End If
                        instance3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            instance3.chiffre3.Text = chiffre3d
                            instance3.chiffre4.Text = chiffre1g
                        Else
                            instance3.chiffre3.Text = chiffre1g
                            instance3.chiffre4.Text = chiffre3d
                        End If
                        instance3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here comes from the right-hand neighbour, unlike attempts 1 and 2, where
                ' it comes from the tile above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        instance3.chiffre5.Text = chiffre4g
                        instance3.chiffre6.Text = chiffre1d
                        instance3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            instance3.chiffre5.Text = chiffre4g
                            instance3.chiffre6.Text = chiffre1d
                        Else
                            instance3.chiffre5.Text = chiffre1d
                            instance3.chiffre6.Text = chiffre4g
                        End If
                        instance3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            instance3.chiffre5.Text = chiffre4g
                            instance3.chiffre6.Text = chiffre1d
                        Else
                            instance3.chiffre5.Text = chiffre1d
                            instance3.chiffre6.Text = chiffre4g
                        End If
                        instance3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            instance3.chiffre5.Text = chiffre4g
                            instance3.chiffre6.Text = chiffre1d
                        Else
                            instance3.chiffre5.Text = chiffre1d
                            instance3.chiffre6.Text = chiffre4g
                        End If
                        instance3.signe3.Text = ":"
                    End If
                End If
                ' The unused-row markers use the trd3 and trh3 flags. The total is disabled only
                ' when both are 0.
                If trd3 = 0 Then
                    instance3.chiffre3.Text = "/"
                    instance3.chiffre4.Text = "/"
                    instance3.resultat2.Text = "/"
                    instance3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    instance3.chiffre5.Text = "/"
                    instance3.chiffre6.Text = "/"
                    instance3.resultat3.Text = "/"
                    instance3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    instance3.total.Text = "/"
                    instance3.total.Enabled = False
                End If
                ' The operand prefixes for rows 2 and 3 depend on this attempt's own side flags.
                If chiffremultiple = 1 Then
                    instance3.m1.Text = nombrechiffre & " x"
                    instance3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        instance3.m3.Text = nombrechiffre & " x"
                        instance3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        instance3.m5.Text = nombrechiffre & " x"
                        instance3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No attempt anchored, for example because of a drop on empty board or below the socle
        ' limit, so the tile goes back to triangle3_1's spot. It stays enabled, because no snap
        ' disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_4.Top = triangle3_1.Top
            triangle3_4.Left = triangle3_1.Left
        End If

        ' Exactly one trg flag can be 1, so the counter goes up by one per successful placement.
        ' Early exits skip this, so rejected drops are not counted.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            ' The label shows the updated count as text after each successful placement.
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
