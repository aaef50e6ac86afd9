' Lets the player drop triangle tile triangle42_6 onto a board in Panel1, snap it beside or under
' a placed tile, and get an arithmetic exercise built from the numbers on the touching sides. On a
' left release the handler sets this tile's own side values, then tries the snap modes in turn.
' After a snap it looks for neighbours on the tile's other free sides, checking each one's colour
' code through couleur_triangle and its number through chiffrage. It then rejects an overlap with
' a placed even-numbered tile and fills a new calculseul window with one row per touching pair.
' The position of triangle42_1 is the home spot that every rejected or unsnapped drop returns to.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Handles the release of tile triangle42_6 on Panel1. A right-button release swaps it for
    ''' triangle42_1. Otherwise the method tries three snap modes in a fixed order: beside the right
    ''' edge of a placed tile, beside its left edge, then under it. Each later mode is tried only if
    ''' no earlier one snapped, so at most one snap happens per release.
    ''' </summary>
    Private Sub triangle42_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_6.MouseUpEvent
        ' Button code 2 is the right button. The two tiles share one spot: hiding this one and
        ' raising triangle42_1 flips the piece in place. Nothing else runs, so no snap, window or
        ' counter change follows.
        If e.button = 2 Then
            triangle42_6.Visible = False
            triangle42_1.Visible = True
            triangle42_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button code that is not 2 still goes
        ' through the snap logic below.
        If e.button = 1 Then _mouseDown = False
        ' Every snap and neighbour flag is cleared on each release. The decisions after the three
        ' modes test these flags with = 0 and = 1, so a value left over from an earlier drop would
        ' send control down the wrong branch.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's fixed side values. chiffre1g pairs with a neighbour on its left,
        ' chiffre1d with one on its right, and chiffre1h with the one above. For example, in the
        ' first mode the left pair is chiffre2d against 3.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1h = 7

        ' Scans tile names triangle1_1 to triangle61_5, with suffixes 1, 3 and 5 only. Those
        ' odd-suffix tiles are the ones a drop can snap to.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Builds the name to look for, for example a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                ' The tile is found by name, so the whole control list is walked once for every
                ' name. A name with no control on Panel1 is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a tile already placed, so only fixed tiles can
                        ' anchor a drop. The height test makes the drop count only when this tile
                        ' is released high enough above socle1. For example, with socle1.Top 500
                        ' and a tile height of 50, Top must be below 450.
                        If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix.
                            ' "triangle12_3" becomes "12_3", so couleur1 becomes "coul12_3d",
                            ' which names the right-hand side of that tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The code reads couleur right after this call and treats it as the
                            ' colour code of the side named in couleur1.
                            couleur_triangle()
                            ' Target spot is the same Top and 30 px to the right of the placed
                            ' tile, with a ±10 px window on each axis. For example, a tile at Top
                            ' 100, Left 200 gives the target 100, 230. A release at 106, 238
                            ' differs by 6 and 8, so it snaps.
                            If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left + 30) <= 10 And triangle42_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right side coded 1 to 4 accepts this tile. Any other code
                                ' sends the tile home and ends the handler, so no window opens and
                                ' the counter is not increased.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly onto the target, so the neighbour tests below
                                    ' can use exact equality rather than the ±10 window.
                                    triangle42_6.Top = ctrl.Top
                                    triangle42_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed. This matters for the
                                    ' overlap test further down and for other tiles that later use
                                    ' it as an anchor.
                                    triangle42_6.Enabled = False
                                    ' trg1 = 1 marks the first mode as taken. This turns on its
                                    ' neighbour checks and result window, and the later modes are
                                    ' tried only while it stays 0.
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the tile goes back to triangle42_1's spot.
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the tile fixed, look for a placed tile touching its right side, exactly 30 px
        ' further right at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' The same odd-suffix name scan as the snap loop, but without the height test.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only placed tiles count as neighbours.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because the snap set Top and Left to
                                ' whole offsets from the anchor.
                                If triangle42_6.Left + 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                    ' A neighbour's left side must be coded 1 or 4. Any other code
                                    ' undoes the whole placement: the tile goes home, is enabled
                                    ' again, and the handler ends.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The value read from that left side becomes the first
                                        ' operand of the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling matters because the snap had disabled the
                                        ' tile. Without it the piece sitting at home would still
                                        ' count as placed.
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        triangle42_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, look for a placed tile directly above, whose Top is exactly 53 px smaller and
        ' whose Left is the same.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with this tile at Top 153, Left 230, a placed tile
                                ' at Top 100, Left 230 is the one above.
                                If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                    ' The bottom side of the tile above must be coded 2 or 4.
                                    ' Otherwise the drop is undone as with the right neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        triangle42_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard. If a placed even-suffix tile (suffix 2, 4 or 6) already sits at exactly
        ' this Top and Left, the drop is cancelled.
        For h = 1 To 61
            ' Suffixes 2, 4 and 6 are the tiles of the same kind as triangle42_6, as opposed to
            ' the odd-suffix tiles scanned above.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the tile from matching itself, since after a
                            ' snap it is disabled and sits on its own position. The guard runs
                            ' after the neighbour checks, so a cancelled drop may already have set
                            ' trd1 or trh1. Exiting here also skips the window and the counter.
                            If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_6" Then
                                triangle42_6.Enabled = True
                                triangle42_6.Top = triangle42_1.Top
                                triangle42_6.Left = triangle42_1.Left
                                triangle42_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One exercise window per successful snap. Row 1 always holds the anchor pair, and rows 2
        ' and 3 are filled only for the neighbours found.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on every snap. Its labels are filled
            ' after Show.
            Dim calcutotal As New calculseul
            calcutotal.Show()
            ' operation chooses the sign and the operand order. Values other than 1 to 4 leave row
            ' 1's operands and sign unset.
            If operation = 1 Then
                calcutotal.chiffre1.Text = chiffre2d
                calcutotal.chiffre2.Text = chiffre1g
                calcutotal.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the greater value, by the > comparison, goes into chiffre1. For example,
                ' chiffre2d = 5 against chiffre1g = 3 shows 5 - 3, and chiffre2d = 2 shows 3 - 2.
                If chiffre2d > chiffre1g Then
                    calcutotal.chiffre1.Text = chiffre2d
                    calcutotal.chiffre2.Text = chiffre1g
                Else
                    calcutotal.chiffre1.Text = chiffre1g
                    calcutotal.chiffre2.Text = chiffre2d
                End If
                calcutotal.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' about equal chance. The draw decides which factor is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcutotal.chiffre1.Text = chiffre2d
                    calcutotal.chiffre2.Text = chiffre1g
                Else
                    calcutotal.chiffre1.Text = chiffre1g
                    calcutotal.chiffre2.Text = chiffre2d
                End If
                calcutotal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcutotal.chiffre1.Text = chiffre2d
                    calcutotal.chiffre2.Text = chiffre1g
                Else
                    calcutotal.chiffre1.Text = chiffre1g
                    calcutotal.chiffre2.Text = chiffre2d
                End If
                calcutotal.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left-side value chiffre3g with this tile's right
            ' side, chiffre1d = 7, using the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcutotal.chiffre3.Text = chiffre3g
                    calcutotal.chiffre4.Text = chiffre1d
                    calcutotal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcutotal.chiffre3.Text = chiffre3g
                        calcutotal.chiffre4.Text = chiffre1d
                    Else
                        calcutotal.chiffre3.Text = chiffre1d
                        calcutotal.chiffre4.Text = chiffre3g
                    End If
                    calcutotal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcutotal.chiffre3.Text = chiffre3g
                        calcutotal.chiffre4.Text = chiffre1d
                    Else
                        calcutotal.chiffre3.Text = chiffre1d
                        calcutotal.chiffre4.Text = chiffre3g
                    End If
                    calcutotal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcutotal.chiffre3.Text = chiffre3g
                        calcutotal.chiffre4.Text = chiffre1d
                    Else
                        calcutotal.chiffre3.Text = chiffre1d
                        calcutotal.chiffre4.Text = chiffre3g
                    End If
                    calcutotal.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the bottom value of the tile above, chiffre4b, with this tile's top
            ' side, chiffre1h = 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcutotal.chiffre5.Text = chiffre4b
                    calcutotal.chiffre6.Text = chiffre1h
                    calcutotal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcutotal.chiffre5.Text = chiffre4b
                        calcutotal.chiffre6.Text = chiffre1h
                    Else
                        calcutotal.chiffre5.Text = chiffre1h
                        calcutotal.chiffre6.Text = chiffre4b
                    End If
                    calcutotal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcutotal.chiffre5.Text = chiffre4b
                        calcutotal.chiffre6.Text = chiffre1h
                    Else
                        calcutotal.chiffre5.Text = chiffre1h
                        calcutotal.chiffre6.Text = chiffre4b
                    End If
                    calcutotal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcutotal.chiffre5.Text = chiffre4b
                        calcutotal.chiffre6.Text = chiffre1h
                    Else
                        calcutotal.chiffre5.Text = chiffre1h
                        calcutotal.chiffre6.Text = chiffre4b
                    End If
                    calcutotal.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour fills its row with "/" and disables that row's result box, so
            ' only real pairs can be answered.
            If trd1 = 0 Then
                calcutotal.chiffre3.Text = "/"
                calcutotal.chiffre4.Text = "/"
                calcutotal.resultat2.Text = "/"
                calcutotal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcutotal.chiffre5.Text = "/"
                calcutotal.chiffre6.Text = "/"
                calcutotal.resultat3.Text = "/"
                calcutotal.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcutotal.total.Text = "/"
                calcutotal.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand in use gets a multiplier prefix. For
            ' example, nombrechiffre = 3 labels them "3 x". Rows without a neighbour keep their m
            ' labels untouched.
            If chiffremultiple = 1 Then
                calcutotal.m1.Text = nombrechiffre & " x"
                calcutotal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcutotal.m3.Text = nombrechiffre & " x"
                    calcutotal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcutotal.m5.Text = nombrechiffre & " x"
                    calcutotal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second mode, tried only when the first did not snap: place the tile 30 px to the left of
        ' a placed tile.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the anchor's Left minus 30, at the same Top,
                                ' within ±10 px. For example, an anchor at 100, 200 gives 100,
                                ' 170, and a release at 95, 178 snaps.
                                If triangle42_6.Top - ctrl.Top <= 10 And triangle42_6.Top - ctrl.Top >= -10 And triangle42_6.Left - (ctrl.Left - 30) <= 10 And triangle42_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left side must be coded 1 or 4. Otherwise the
                                    ' tile goes home and the handler ends.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_6.Top = ctrl.Top
                                        triangle42_6.Left = ctrl.Left - 30
                                        triangle42_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode. Nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this mode the touching tile on the right is the anchor itself, so the only
            ' side-neighbour search is on the left, exactly 30 px to the left.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour's right side accepts codes 1 to 4, and
                                    ' its value chiffre3d will pair with this tile's left side,
                                    ' chiffre1g = 3.
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Look for a tile directly above, 53 px up at the same Left. Its bottom side must be
            ' coded 2 or 4, and its value goes into chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle42_6.Top - 53 = ctrl3.Top And triangle42_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in the first mode, run against this mode's snapped
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 here pairs the anchor's left-side value chiffre2g with this tile's right side,
            ' chiffre1d = 7.
            If trg2 = 1 Then
                Dim calcutotal As New calculseul
                calcutotal.Show()
                If operation = 1 Then
                    ' For "+" the anchor's value always comes first, with no reordering.
                    calcutotal.chiffre1.Text = chiffre2g
                    calcutotal.chiffre2.Text = chiffre1d
                    calcutotal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcutotal.chiffre1.Text = chiffre2g
                        calcutotal.chiffre2.Text = chiffre1d
                    Else
                        calcutotal.chiffre1.Text = chiffre1d
                        calcutotal.chiffre2.Text = chiffre2g
                    End If
                    calcutotal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcutotal.chiffre1.Text = chiffre2g
                        calcutotal.chiffre2.Text = chiffre1d
                    Else
                        calcutotal.chiffre1.Text = chiffre1d
                        calcutotal.chiffre2.Text = chiffre2g
                    End If
                    calcutotal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcutotal.chiffre1.Text = chiffre2g
                        calcutotal.chiffre2.Text = chiffre1d
                    Else
                        calcutotal.chiffre1.Text = chiffre1d
                        calcutotal.chiffre2.Text = chiffre2g
                    End If
                    calcutotal.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's value chiffre3d with this tile's left side,
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcutotal.chiffre3.Text = chiffre3d
                        calcutotal.chiffre4.Text = chiffre1g
                        calcutotal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the value of the tile above, chiffre4b, with chiffre1h, as in the
                ' first mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcutotal.chiffre5.Text = chiffre4b
                        calcutotal.chiffre6.Text = chiffre1h
                        calcutotal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcutotal.chiffre5.Text = chiffre4b
                            calcutotal.chiffre6.Text = chiffre1h
                        Else
                            calcutotal.chiffre5.Text = chiffre1h
                            calcutotal.chiffre6.Text = chiffre4b
                        End If
                        calcutotal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcutotal.chiffre5.Text = chiffre4b
                            calcutotal.chiffre6.Text = chiffre1h
                        Else
                            calcutotal.chiffre5.Text = chiffre1h
                            calcutotal.chiffre6.Text = chiffre4b
                        End If
                        calcutotal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcutotal.chiffre5.Text = chiffre4b
                            calcutotal.chiffre6.Text = chiffre1h
                        Else
                            calcutotal.chiffre5.Text = chiffre1h
                            calcutotal.chiffre6.Text = chiffre4b
                        End If
                        calcutotal.signe3.Text = ":"
                    End If
                End If

                ' The same "/" filling and disabling as in the first mode, driven by this mode's
                ' own flags.
                If trd2 = 0 Then
                    calcutotal.chiffre3.Text = "/"
                    calcutotal.chiffre4.Text = "/"
                    calcutotal.resultat2.Text = "/"
                    calcutotal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcutotal.chiffre5.Text = "/"
                    calcutotal.chiffre6.Text = "/"
                    calcutotal.resultat3.Text = "/"
                    calcutotal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcutotal.total.Text = "/"
                    calcutotal.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcutotal.m1.Text = nombrechiffre & " x"
                    calcutotal.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcutotal.m3.Text = nombrechiffre & " x"
                        calcutotal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcutotal.m5.Text = nombrechiffre & " x"
                        calcutotal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third mode, reached only when neither side snap happened: place the tile directly under
        ' a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the anchor with the same Left, within
                                ' ±10 px. For example, an anchor at Top 100, Left 200 gives 153,
                                ' 200, and a release at 160, 195 differs by 7 and -5, so it snaps.
                                If triangle42_6.Top - ctrl.Top - 53 <= 10 And triangle42_6.Top - ctrl.Top - 53 >= -10 And triangle42_6.Left - ctrl.Left <= 10 And triangle42_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's bottom side must be coded 2 or 4, matching the
                                    ' rule used for a tile above in the other modes.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Exact offsets again, so the side checks below can use
                                        ' exact equality.
                                        triangle42_6.Top = ctrl.Top + 53
                                        triangle42_6.Left = ctrl.Left
                                        triangle42_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_6.Top = triangle42_1.Top
                                        triangle42_6.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Under an anchor, both horizontal neighbours are still free. First look on the left,
            ' 30 px over, where a right side coded 1 to 4 is accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match stores chiffre3d and sets trd3, which later fills
                                    ' row 2.
                                    If triangle42_6.Left - 30 = ctrl2.Left And triangle42_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Then look on the right, 30 px over, where a left side must be coded 1 or 4. The
            ' value goes into chiffre4g and trh3 marks it, so in this mode row 3 holds the right
            ' neighbour rather than a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Here the Left offset is +30, the mirror of the left check
                                    ' above.
                                    If triangle42_6.Left + 30 = ctrl3.Left And triangle42_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_6.Top = triangle42_1.Top
                                            triangle42_6.Left = triangle42_1.Left
                                            triangle42_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard again, now at the under-anchor position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_6.Top = ctrl4.Top And triangle42_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle42_6" Then
                                    triangle42_6.Enabled = True
                                    triangle42_6.Top = triangle42_1.Top
                                    triangle42_6.Left = triangle42_1.Left
                                    triangle42_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exercise window for the third mode, built like the other two but with its own
            ' pairings.
            If trg3 = 1 Then
                Dim calcutotal As New calculseul
                calcutotal.Show()
                If operation = 1 Then
                    ' Row 1 pairs the anchor's bottom value chiffre2b with this tile's top side,
                    ' chiffre1h = 7.
                    calcutotal.chiffre1.Text = chiffre2b
                    calcutotal.chiffre2.Text = chiffre1h
                    calcutotal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcutotal.chiffre1.Text = chiffre2b
                        calcutotal.chiffre2.Text = chiffre1h
                    Else
                        calcutotal.chiffre1.Text = chiffre1h
                        calcutotal.chiffre2.Text = chiffre2b
                    End If
                    calcutotal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcutotal.chiffre1.Text = chiffre2b
                        calcutotal.chiffre2.Text = chiffre1h
                    Else
                        calcutotal.chiffre1.Text = chiffre1h
                        calcutotal.chiffre2.Text = chiffre2b
                    End If
                    calcutotal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcutotal.chiffre1.Text = chiffre2b
                        calcutotal.chiffre2.Text = chiffre1h
                    Else
                        calcutotal.chiffre1.Text = chiffre1h
                        calcutotal.chiffre2.Text = chiffre2b
                    End If
                    calcutotal.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's value chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcutotal.chiffre3.Text = chiffre3d
                        calcutotal.chiffre4.Text = chiffre1g
                        calcutotal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcutotal.chiffre3.Text = chiffre3d
                            calcutotal.chiffre4.Text = chiffre1g
                        Else
                            calcutotal.chiffre3.Text = chiffre1g
                            calcutotal.chiffre4.Text = chiffre3d
                        End If
                        calcutotal.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's value chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcutotal.chiffre5.Text = chiffre4g
                        calcutotal.chiffre6.Text = chiffre1d
                        calcutotal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcutotal.chiffre5.Text = chiffre4g
                            calcutotal.chiffre6.Text = chiffre1d
                        Else
                            calcutotal.chiffre5.Text = chiffre1d
                            calcutotal.chiffre6.Text = chiffre4g
                        End If
                        calcutotal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcutotal.chiffre5.Text = chiffre4g
                            calcutotal.chiffre6.Text = chiffre1d
                        Else
                            calcutotal.chiffre5.Text = chiffre1d
                            calcutotal.chiffre6.Text = chiffre4g
                        End If
                        calcutotal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcutotal.chiffre5.Text = chiffre4g
                            calcutotal.chiffre6.Text = chiffre1d
                        Else
                            calcutotal.chiffre5.Text = chiffre1d
                            calcutotal.chiffre6.Text = chiffre4g
                        End If
                        calcutotal.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calcutotal.chiffre3.Text = "/"
                    calcutotal.chiffre4.Text = "/"
                    calcutotal.resultat2.Text = "/"
                    calcutotal.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcutotal.chiffre5.Text = "/"
                    calcutotal.chiffre6.Text = "/"
                    calcutotal.resultat3.Text = "/"
                    calcutotal.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcutotal.total.Text = "/"
                    calcutotal.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcutotal.m1.Text = nombrechiffre & " x"
                    calcutotal.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcutotal.m3.Text = nombrechiffre & " x"
                        calcutotal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcutotal.m5.Text = nombrechiffre & " x"
                        calcutotal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No mode snapped, for example because the drop missed every target window or was too low.
        ' The tile goes home without being disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_6.Top = triangle42_1.Top
            triangle42_6.Left = triangle42_1.Left
        End If
        ' The counter rises by one for each release that ended in a snap and passed the colour and
        ' overlap checks, since every rejection exits before this point. compteur shows the new
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
