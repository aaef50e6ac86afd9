' Handles the release of the draggable triangle2_5 piece on Panel1 by trying to snap it next to an
' already locked piece: first to the right of one, then to the left, then above, each within a
' 10-pixel window. Colour codes read through couleur_triangle() decide whether the touching edges
' may meet. chiffrage() supplies the neighbour's number on that edge, which is paired with this
' piece's own edge numbers 2, 5 and 8. A colour mismatch, or an overlap with another locked
' odd-numbered piece, sends the piece back to triangle2_2's position and ends the handler at once.
' On a successful snap a new calculseul window is filled with one to three arithmetic rows chosen
' by operation, and the placed-piece counter rises by one; the flags, numbers and loop names used
' here are not declared in this method, so they are shared state outside it.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle2_5 and follows a fixed pipeline: reset flags, find
    ''' an anchor, look for extra neighbours, reject overlaps, then open the calculation window.
    ''' Every failure path resets the position and returns early, so nothing after it happens,
    ''' neither the window nor the counter.
    ''' </summary>
    Private Sub triangle2_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_5.MouseUpEvent
        ' Button 2 swaps the visible piece from triangle2_5 to triangle2_6. The snap checks below do
        ' not run after a right release.
        If e.button = 2 Then
            triangle2_5.Visible = False
            triangle2_6.Visible = True
            ' BringToFront makes the swapped-in piece draw above any overlapping controls in the
            ' panel.
            triangle2_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears the drag flag; the snap logic below runs for any button
            ' other than 2, including a release where button is neither 1 nor 2.
            _mouseDown = False
        End If
        ' Clearing all nine flags on each release matters: trg*, trd* and trh* decide which branch
        ' runs and which calculation rows are filled, so stale values from an earlier release
        ' would open a window or count a placement that did not happen.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: left 2, right 5, bottom 8. Each one is paired with the
        ' number a neighbour shows on the touching edge.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1b = 8
        ' Scans the names triangle1_2 to triangle61_6 with even suffixes only, 183 names in all,
        ' and matches each against every control in Panel1; a name with no control is simply
        ' skipped. Only even-suffixed pieces serve as anchors here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece is one already locked in place, and only locked pieces
                        ' whose Top lies above socle1.Top minus one triangle height can anchor
                        ' this one.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle14_4 gives the key coul14_4d for that neighbour's "d" edge.
                            ' The key is handed over in couleur1, and the result of
                            ' couleur_triangle() is read back from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Right-of-anchor test: the piece must lie within 10 pixels on each
                            ' axis of the spot 30 pixels right of the anchor. Example: an anchor
                            ' at Top 100, Left 200 and a piece at Top 105, Left 232 give
                            ' differences of 5 and 2, so the piece snaps to Top 100, Left 230.
                            If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left + 30) <= 10 And triangle2_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 are the only ones accepted on the anchor's "d"
                                ' edge. chiffrage() then turns the same key into the number read
                                ' back from chiffred.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the piece exactly, and the follow-up checks
                                    ' rely on this because they compare positions with equality,
                                    ' not with a tolerance. If several anchors match, the scan
                                    ' keeps going and the last one found wins.
                                    triangle2_5.Top = ctrl.Top
                                    triangle2_5.Left = ctrl.Left + 30
                                    ' Disabling the piece locks it, using the same marker this
                                    ' code reads to recognise placed pieces.
                                    triangle2_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle2_2's
                                    ' position and leaves at once, so no window opens and the
                                    ' counter does not change.
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left


                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Second neighbour, to the right of the snapped piece: a locked even-suffixed piece
        ' exactly 30 pixels further right on the same Top. Its "g" key must give code 1 or 4, and
        ' its number becomes chiffre3g, which row 2 pairs with this piece's right number
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality rather than a tolerance works here because the snap
                                ' above already placed the piece on the anchor's exact
                                ' coordinates.
                                If triangle2_5.Left + 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first mismatch path, this one re-enables the
                                        ' piece, because the snap above had already locked it.
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour, directly below: a locked piece exactly 53 pixels lower at the same
        ' Left. Its "h" key must give code 3 or 4, and its number chiffre4h is paired with this
        ' piece's bottom number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 is the same vertical offset the above-anchor branch uses when
                                ' it places the piece.
                                If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        triangle2_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If
                    Next

                Next

            Next
        End If
        ' Overlap guard: the odd suffixes 1, 3 and 5 cover the other family of pieces, including
        ' triangle2_5 itself, which the name test excludes. Any other locked odd piece at exactly
        ' the same Top and Left makes the placement invalid, even after neighbour numbers were
        ' collected.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must match exactly; a piece that merely touches
                            ' this one does not count as an overlap.
                            If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                triangle2_5.Enabled = True
                                triangle2_5.Top = triangle2_2.Top
                                triangle2_5.Left = triangle2_2.Left
                                triangle2_5.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Reached only when no early exit fired. A fresh calculseul window is created for each
        ' successful placement, Timer2 starts and valide shows 1; the rows of the window mirror
        ' the three neighbour flags of this branch.
        If trg1 = 1 Then
            Dim cs As New calculseul
            cs.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's number with this piece's left number. Addition keeps the
            ' anchor first. Subtraction and division put the larger value first, e.g. chiffre2d 1
            ' gives 2 - 1 and chiffre2d 7 gives 7 - 2; with equal values the Else branch puts
            ' chiffre1g first, which reads the same. An operation value outside 1 to 4 leaves row
            ' 1 unfilled.
            If operation = 1 Then
                cs.chiffre1.Text = chiffre2d
                cs.chiffre2.Text = chiffre1g
                cs.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' even odds, choosing at random which factor is written first. Randomize with no
                ' argument reseeds from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g
                Else

                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d
                End If
                cs.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cs.chiffre1.Text = chiffre2d
                    cs.chiffre2.Text = chiffre1g

                Else
                    cs.chiffre1.Text = chiffre1g
                    cs.chiffre2.Text = chiffre2d

                End If
                cs.signe1.Text = ":"
            End If
            ' Row 2 exists only when the right-hand neighbour was found. It follows the same
            ' ordering rules as row 1, using chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    cs.chiffre3.Text = chiffre3g
                    cs.chiffre4.Text = chiffre1d
                    cs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d

                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d

                    Else

                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g
                    End If
                    cs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cs.chiffre3.Text = chiffre3g
                        cs.chiffre4.Text = chiffre1d

                    Else
                        cs.chiffre3.Text = chiffre1d
                        cs.chiffre4.Text = chiffre3g

                    End If
                    cs.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the neighbour below, chiffre4h against chiffre1b, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    cs.chiffre5.Text = chiffre4h
                    cs.chiffre6.Text = chiffre1b
                    cs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b

                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h

                    End If
                    cs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b
                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h

                    End If
                    cs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        cs.chiffre5.Text = chiffre4h
                        cs.chiffre6.Text = chiffre1b

                    Else
                        cs.chiffre5.Text = chiffre1b
                        cs.chiffre6.Text = chiffre4h

                    End If
                    cs.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result box, and that
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                cs.chiffre3.Text = "/"
                cs.chiffre4.Text = "/"
                cs.resultat2.Text = "/"
                cs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                cs.chiffre5.Text = "/"
                cs.chiffre6.Text = "/"
                cs.resultat3.Text = "/"
                cs.resultat3.Enabled = False
            End If

            ' When neither extra row exists, the total box is also marked "/" and disabled; any
            ' one extra row keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                cs.total.Text = "/"
                cs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each active row get nombrechiffre
            ' followed by " x"; labels of missing rows are left as they are.
            If chiffremultiple = 1 Then
                cs.m1.Text = nombrechiffre & " x"
                cs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    cs.m3.Text = nombrechiffre & " x"
                    cs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    cs.m5.Text = nombrechiffre & " x"
                    cs.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Left-of-anchor branch, tried only when no right-of snap happened. The target is 30
        ' pixels left of the anchor, the anchor's "g" key must give code 1 or 4, and its number
        ' chiffre2g pairs with this piece's right number chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200 gives a target Left of 170, so a
                                ' piece released at Left 163, a difference of -7, still snaps.
                                If triangle2_5.Top - ctrl.Top <= 10 And triangle2_5.Top - ctrl.Top >= -10 And triangle2_5.Left - (ctrl.Left - 30) <= 10 And triangle2_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_5.Top = ctrl.Top
                                        triangle2_5.Left = ctrl.Left - 30
                                        triangle2_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 in this branch only; nothing in this
                                        ' method clears it.
                                        gauche = 1

                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' The second neighbour sits on the far side, exactly 30 pixels left of the snapped
            ' piece. Its "d" key must give code 2 or 4, and its number chiffre3d is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour-below check is the same as in the first branch, but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle2_5.Top + 53 = ctrl3.Top And triangle2_5.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If
            ' Same overlap guard as before, now applied at the left-of position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Window for the left-of branch: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. Each row is
            ' ordered by the same rules as in the first branch.
            If trg2 = 1 Then
                Dim c2 As New calculseul
                c2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g

                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g

                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g

                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d

                        End If
                        c2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4h
                        c2.chiffre6.Text = chiffre1b
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b

                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h

                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b

                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = ":"
                    End If


                End If

                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Above-anchor branch, tried only when neither side snap happened. The piece goes 53
        ' pixels above the anchor at the same Left, and the anchor's "h" key must give code 3 or
        ' 4; its number chiffre2h is paired with this piece's bottom number chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The tolerance is applied to Top minus (anchor Top minus 53).
                                ' Example: an anchor at Top 200 and a piece at Top 150 give 150 -
                                ' 200 + 53 = 3, which is within 10, so the piece snaps to Top 147.
                                If triangle2_5.Top - ctrl.Top + 53 <= 10 And triangle2_5.Top - ctrl.Top + 53 >= -10 And triangle2_5.Left - ctrl.Left <= 10 And triangle2_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed 53 pixels above the anchor, the same
                                        ' offset the below-neighbour checks use.
                                        triangle2_5.Top = ctrl.Top - 53
                                        triangle2_5.Left = ctrl.Left
                                        triangle2_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_5.Top = triangle2_2.Top
                                        triangle2_5.Left = triangle2_2.Left
                                        Exit Sub


                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' Side neighbours of the raised piece: one exactly 30 pixels to the left, checked on
            ' its "d" key, and one exactly 30 pixels to the right, checked on its "g" key. Either
            ' match sets trd3, and row 2 of the window is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_5.Left - 30 = ctrl2.Left And triangle2_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle2_5.Left + 30 = ctrl3.Left And triangle2_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle2_5.Top = triangle2_2.Top
                                            triangle2_5.Left = triangle2_2.Left
                                            triangle2_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If
                        Next

                    Next

                Next
            End If
            ' Overlap guard for the raised position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_5.Top = ctrl4.Top And triangle2_5.Left = ctrl4.Left And ctrl4.Name <> "triangle2_5" Then
                                    triangle2_5.Enabled = True
                                    triangle2_5.Top = triangle2_2.Top
                                    triangle2_5.Left = triangle2_2.Left
                                    triangle2_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If
                    Next
                Next
            Next
            ' Window for the above branch: row 1 pairs chiffre2h with chiffre1b, and rows 2 and 3
            ' follow trd3 and trh3 with the same ordering rules as before.
            If trg3 = 1 Then
                Dim c3 As New calculseul

                c3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2h
                    c3.chiffre2.Text = chiffre1b
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4h
                        c3.chiffre6.Text = chiffre1b
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = ":"
                    End If


                End If
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' With no anchor in any direction, the piece returns to triangle2_2's position and nothing
        ' else changes.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_5.Top = triangle2_2.Top
            triangle2_5.Left = triangle2_2.Left

        End If
        ' Each successful release counts exactly once: compteurtriangle counts placed pieces and
        ' is shown in compteur. The early exits above skip this, so rejected drops are never
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
