' Handles the release of the draggable triangle53_2 piece by trying to snap it against a piece
' already placed in Panel1, then opening a calculseul exercise window built from the edges that
' meet. Three placement attempts run in a fixed order: to the right of a placed piece, to its
' left, then below it, and each later attempt runs only if the earlier ones did not snap. Each
' attempt snaps within a 10-pixel tolerance, then looks for exact neighbours on the other two
' sides. A drop is sent back to triangle53_1's position if couleur_triangle reports an edge value
' outside the allowed set, or if another placed even-numbered piece already sits at the same spot.
' The trg/trd/trh flags carry each search's outcome to the form-filling code, chiffrage supplies
' edge numbers through shared fields, and a kept placement increments compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right-button check returns, so the placement scan below does not run after a right
    ''' release. Button 2 swaps triangle53_2 for triangle53_3. Button 1 ends the drag.
    ''' </summary>
    Private Sub triangle53_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_2.MouseUpEvent
        If e.button = 2 Then
            triangle53_2.Visible = False
            triangle53_3.Visible = True
            triangle53_3.BringToFront()
            Exit Sub
        End If
        ' A release with any button other than 1 or 2 still runs the whole placement scan below
        ' but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on each release because they decide, further down, which
        ' attempt ran, which form rows get filled and whether the counter moves. A value left over
        ' from an earlier release would wrongly enable those steps.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: chiffre1g for its left edge, chiffre1d for its
        ' right edge and chiffre1h for the edge shared with the piece above or below. In every
        ' exercise row, each one is paired with the number of whichever neighbour edge touches
        ' that side.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 1
        ' First attempt: place triangle53_2 to the right of a placed piece. Only names with odd
        ' suffixes 1, 3 and 5 are tried for numbers 1 to 61, which gives 183 names. Each name is
        ' compared against every control in Panel1, so a name with no matching control is simply
        ' skipped.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this builds "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, since this handler disables
                        ' triangle53_2 itself when it snaps. The height test only accepts drops
                        ' above the base. For example, with socle1.Top = 600 and
                        ' triangle1_1.Height = 53, the drop must have Top below 547.
                        If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has eight characters, so Mid from position 9 keeps the
                            ' "number_suffix" tail. The length 12 is longer than any such tail, so
                            ' the whole tail is taken: "triangle12_3" gives "coul12_3d". The final
                            ' letter picks the candidate's right edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs with couleur1 set and couleur is read right
                            ' after it. It runs for every placed candidate, even one too far away
                            ' to be snapped to.
                            couleur_triangle()
                            ' Snap window: both offsets from the point (ctrl.Top, ctrl.Left + 30)
                            ' must lie within -10 to +10. For example, a drop at Top = ctrl.Top +
                            ' 7 and Left = ctrl.Left + 36 gives offsets 7 and 6, so it snaps.
                            If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left + 30) <= 10 And triangle53_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a right edge only the values 1 and 4 are accepted. Any other
                                ' value close enough to snap sends the piece home at once, with no
                                ' form and no count.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is run after chiffre is set, and chiffred is read
                                    ' right after it as the number of the candidate's right edge.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact snap matters because the neighbour and overlap
                                    ' checks below compare positions with strict equality.
                                    triangle53_2.Top = ctrl.Top
                                    triangle53_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle53_2 as placed for the
                                    ' disabled-control tests that every scan in this handler uses.
                                    triangle53_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A snap-range candidate with a refused right-edge value
                                    ' returns the piece to triangle53_1's position. The other
                                    ' attempts are never tried after this.
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, look for a second placed piece exactly 30 pixels further right on the same
        ' row, sharing triangle53_2's right side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects that neighbour's left edge.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The match is exact, unlike the 10-pixel window above. If
                                ' triangle53_2 snapped to Left = 130, only a piece at Left = 160
                                ' with the same Top qualifies.
                                If triangle53_2.Left + 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                    ' Left edges accept 3 or 4. A mismatch undoes the snap and
                                    ' re-enables the piece, so it can be dragged again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d, this piece's
                                        ' right edge, in form row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a placed piece exactly 53 pixels higher at the same Left, so that its bottom
        ' edge ("b") touches triangle53_2.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                    ' Bottom edges accept any of the values 1 to 4. Any other
                                    ' value undoes the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is shared with the second attempt and is
                                        ' paired with chiffre1h in form row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        triangle53_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: if a placed even-numbered piece has exactly the same Top and Left, the
        ' drop is refused. It runs even when nothing snapped, and triangle53_2 is skipped by name
        ' because it belongs to this same even-numbered set.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Because equality is exact, this only catches a position that matches
                            ' another even piece to the pixel. That is the case after a snap onto
                            ' a grid slot another even piece already fills.
                            If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                triangle53_2.Enabled = True
                                triangle53_2.Top = triangle53_1.Top
                                triangle53_2.Left = triangle53_1.Left
                                triangle53_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A snap that passed every check gets its own exercise window. Row 1 is always filled,
        ' while rows 2 and 3 are filled only for the neighbours found above.
        If trg1 = 1 Then
            ' A new calculseul is created on every successful drop and shown before its fields are
            ' filled, so several can be open at once.
            Dim fe1 As New calculseul()
            fe1.Show()
            ' operation picks the sign. Any value other than 1 to 4 leaves row 1's numbers and
            ' sign unset.
            If operation = 1 Then
                fe1.chiffre1.Text = chiffre2d
                fe1.chiffre2.Text = chiffre1g
                fe1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first. With chiffre2d = 2 and chiffre1g =
                ' 4, the row reads 4 - 2.
                If chiffre2d > chiffre1g Then
                    fe1.chiffre1.Text = chiffre2d
                    fe1.chiffre2.Text = chiffre1g
                Else
                    fe1.chiffre1.Text = chiffre1g
                    fe1.chiffre2.Text = chiffre2d
                End If
                fe1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For Rnd = 0.7 it gives Int(2.4) = 2, so the operands appear swapped.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fe1.chiffre1.Text = chiffre2d
                    fe1.chiffre2.Text = chiffre1g
                Else
                    fe1.chiffre1.Text = chiffre1g
                    fe1.chiffre2.Text = chiffre2d
                End If
                fe1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    fe1.chiffre1.Text = chiffre2d
                    fe1.chiffre2.Text = chiffre1g
                Else
                    fe1.chiffre1.Text = chiffre1g
                    fe1.chiffre2.Text = chiffre2d
                End If
                fe1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left edge with this piece's right edge and follows
            ' the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fe1.chiffre3.Text = chiffre3g
                    fe1.chiffre4.Text = chiffre1d
                    fe1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fe1.chiffre3.Text = chiffre3g
                        fe1.chiffre4.Text = chiffre1d
                    Else
                        fe1.chiffre3.Text = chiffre1d
                        fe1.chiffre4.Text = chiffre3g
                    End If
                    fe1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fe1.chiffre3.Text = chiffre3g
                        fe1.chiffre4.Text = chiffre1d
                    Else
                        fe1.chiffre3.Text = chiffre1d
                        fe1.chiffre4.Text = chiffre3g
                    End If
                    fe1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fe1.chiffre3.Text = chiffre3g
                        fe1.chiffre4.Text = chiffre1d
                    Else
                        fe1.chiffre3.Text = chiffre1d
                        fe1.chiffre4.Text = chiffre3g
                    End If
                    fe1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper piece's bottom edge with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fe1.chiffre5.Text = chiffre4b
                    fe1.chiffre6.Text = chiffre1h
                    fe1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fe1.chiffre5.Text = chiffre4b
                        fe1.chiffre6.Text = chiffre1h
                    Else
                        fe1.chiffre5.Text = chiffre1h
                        fe1.chiffre6.Text = chiffre4b
                    End If
                    fe1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fe1.chiffre5.Text = chiffre4b
                        fe1.chiffre6.Text = chiffre1h
                    Else
                        fe1.chiffre5.Text = chiffre1h
                        fe1.chiffre6.Text = chiffre4b
                    End If
                    fe1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fe1.chiffre5.Text = chiffre4b
                        fe1.chiffre6.Text = chiffre1h
                    Else
                        fe1.chiffre5.Text = chiffre1h
                        fe1.chiffre6.Text = chiffre4b
                    End If
                    fe1.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" placeholders and disables its result box,
            ' so that row cannot be answered.
            If trd1 = 0 Then
                fe1.chiffre3.Text = "/"
                fe1.chiffre4.Text = "/"
                fe1.resultat2.Text = "/"
                fe1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fe1.chiffre5.Text = "/"
                fe1.chiffre6.Text = "/"
                fe1.resultat3.Text = "/"
                fe1.resultat3.Enabled = False
            End If
            ' The total is disabled only when both optional rows are missing. With one neighbour
            ' found, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                fe1.total.Text = "/"
                fe1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label is prefixed with nombrechiffre and "
            ' x", but only on rows that were actually filled.
            If chiffremultiple = 1 Then
                fe1.m1.Text = CStr(nombrechiffre) + " x"
                fe1.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    fe1.m3.Text = CStr(nombrechiffre) + " x"
                    fe1.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    fe1.m5.Text = CStr(nombrechiffre) + " x"
                    fe1.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If
        ' Second attempt, tried only when the first did not snap: place triangle53_2 to the left
        ' of a placed odd-numbered piece.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the candidate's left edge ("g") is the one that
                                ' touches triangle53_2.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The snap point is 30 pixels left of the candidate, with the same
                                ' 10-pixel window in each direction.
                                If triangle53_2.Top - ctrl.Top <= 10 And triangle53_2.Top - ctrl.Top >= -10 And triangle53_2.Left - (ctrl.Left - 30) <= 10 And triangle53_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' attempt's form.
                                        chiffre2g = chiffreg
                                        triangle53_2.Top = ctrl.Top
                                        triangle53_2.Left = ctrl.Left - 30
                                        triangle53_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this attempt, and the reset
                                        ' at the top of this handler does not clear it.
                                        gauche = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed piece exactly 30 pixels further left whose right edge ("d")
            ' touches triangle53_2's left side.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is checked exactly as in the first attempt, writing to the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle53_2.Top - 53 = ctrl3.Top And triangle53_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check runs again for every release that reaches this point with
            ' trg1 = 0, even when this attempt found nothing.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form rows for this attempt: left-edge partner chiffre2g with chiffre1d, left
            ' neighbour chiffre3d with chiffre1g, and upper piece chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim fe2 As New calculseul()
                fe2.Show()
                If operation = 1 Then
                    fe2.chiffre1.Text = chiffre2g
                    fe2.chiffre2.Text = chiffre1d
                    fe2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fe2.chiffre1.Text = chiffre2g
                        fe2.chiffre2.Text = chiffre1d
                    Else
                        fe2.chiffre1.Text = chiffre1d
                        fe2.chiffre2.Text = chiffre2g
                    End If
                    fe2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fe2.chiffre1.Text = chiffre2g
                        fe2.chiffre2.Text = chiffre1d
                    Else
                        fe2.chiffre1.Text = chiffre1d
                        fe2.chiffre2.Text = chiffre2g
                    End If
                    fe2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fe2.chiffre1.Text = chiffre2g
                        fe2.chiffre2.Text = chiffre1d
                    Else
                        fe2.chiffre1.Text = chiffre1d
                        fe2.chiffre2.Text = chiffre2g
                    End If
                    fe2.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left-hand neighbour search succeeded.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fe2.chiffre3.Text = chiffre3d
                        fe2.chiffre4.Text = chiffre1g
                        fe2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fe2.chiffre3.Text = chiffre3d
                            fe2.chiffre4.Text = chiffre1g
                        Else
                            fe2.chiffre3.Text = chiffre1g
                            fe2.chiffre4.Text = chiffre3d
                        End If
                        fe2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fe2.chiffre3.Text = chiffre3d
                            fe2.chiffre4.Text = chiffre1g
                        Else
                            fe2.chiffre3.Text = chiffre1g
                            fe2.chiffre4.Text = chiffre3d
                        End If
                        fe2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fe2.chiffre3.Text = chiffre3d
                            fe2.chiffre4.Text = chiffre1g
                        Else
                            fe2.chiffre3.Text = chiffre1g
                            fe2.chiffre4.Text = chiffre3d
                        End If
                        fe2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if a piece was found directly above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fe2.chiffre5.Text = chiffre4b
                        fe2.chiffre6.Text = chiffre1h
                        fe2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fe2.chiffre5.Text = chiffre4b
                            fe2.chiffre6.Text = chiffre1h
                        Else
                            fe2.chiffre5.Text = chiffre1h
                            fe2.chiffre6.Text = chiffre4b
                        End If
                        fe2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fe2.chiffre5.Text = chiffre4b
                            fe2.chiffre6.Text = chiffre1h
                        Else
                            fe2.chiffre5.Text = chiffre1h
                            fe2.chiffre6.Text = chiffre4b
                        End If
                        fe2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fe2.chiffre5.Text = chiffre4b
                            fe2.chiffre6.Text = chiffre1h
                        Else
                            fe2.chiffre5.Text = chiffre1h
                            fe2.chiffre6.Text = chiffre4b
                        End If
                        fe2.signe3.Text = ":"
                    End If
                End If
                ' A missing row gets "/" placeholders and a disabled result box, as for the first
                ' attempt.
                If trd2 = 0 Then
                    fe2.chiffre3.Text = "/"
                    fe2.chiffre4.Text = "/"
                    fe2.resultat2.Text = "/"
                    fe2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fe2.chiffre5.Text = "/"
                    fe2.chiffre6.Text = "/"
                    fe2.resultat3.Text = "/"
                    fe2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fe2.total.Text = "/"
                    fe2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same rule as in the first attempt.
                If chiffremultiple = 1 Then
                    fe2.m1.Text = CStr(nombrechiffre) + " x"
                    fe2.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        fe2.m3.Text = CStr(nombrechiffre) + " x"
                        fe2.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        fe2.m5.Text = CStr(nombrechiffre) + " x"
                        fe2.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, run only when neither side placement snapped: place triangle53_2 directly
        ' under a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle53_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's bottom edge ("b") is the one tested here.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The snap point is 53 pixels below the candidate at the same
                                ' Left. For example, a candidate at Top = 200 accepts a drop with
                                ' Top between 243 and 263.
                                If triangle53_2.Top - ctrl.Top - 53 <= 10 And triangle53_2.Top - ctrl.Top - 53 >= -10 And triangle53_2.Left - ctrl.Left <= 10 And triangle53_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' After this, the piece above is exactly 53 pixels higher,
                                        ' which matches the relation the first two attempts test
                                        ' for.
                                        triangle53_2.Top = ctrl.Top + 53
                                        triangle53_2.Left = ctrl.Left
                                        triangle53_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle53_2.Top = triangle53_1.Top
                                        triangle53_2.Left = triangle53_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour must sit exactly 30 pixels to the left and contribute its right
            ' edge, using values 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle53_2.Left - 30 = ctrl2.Left And triangle53_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour must sit exactly 30 pixels to the right and contribute its left
            ' edge, using values 3 or 4.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle53_2.Left + 30 = ctrl3.Left And triangle53_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g is only set here and is paired with
                                            ' chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle53_2.Top = triangle53_1.Top
                                            triangle53_2.Left = triangle53_1.Left
                                            triangle53_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more before the third attempt's form is built.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_2.Top = ctrl4.Top And triangle53_2.Left = ctrl4.Left And ctrl4.Name <> "triangle53_2" Then
                                    triangle53_2.Enabled = True
                                    triangle53_2.Top = triangle53_1.Top
                                    triangle53_2.Left = triangle53_1.Left
                                    triangle53_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 here pairs the upper piece's bottom edge with chiffre1h, so the vertical pair
            ' comes first. Rows 2 and 3 hold the left and right neighbours.
            If trg3 = 1 Then
                Dim fe3 As New calculseul()
                fe3.Show()
                If operation = 1 Then
                    fe3.chiffre1.Text = chiffre2b
                    fe3.chiffre2.Text = chiffre1h
                    fe3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fe3.chiffre1.Text = chiffre2b
                        fe3.chiffre2.Text = chiffre1h
                    Else
                        fe3.chiffre1.Text = chiffre1h
                        fe3.chiffre2.Text = chiffre2b
                    End If
                    fe3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fe3.chiffre1.Text = chiffre2b
                        fe3.chiffre2.Text = chiffre1h
                    Else
                        fe3.chiffre1.Text = chiffre1h
                        fe3.chiffre2.Text = chiffre2b
                    End If
                    fe3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fe3.chiffre1.Text = chiffre2b
                        fe3.chiffre2.Text = chiffre1h
                    Else
                        fe3.chiffre1.Text = chiffre1h
                        fe3.chiffre2.Text = chiffre2b
                    End If
                    fe3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's right edge chiffre3d with this piece's left
                ' edge chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fe3.chiffre3.Text = chiffre3d
                        fe3.chiffre4.Text = chiffre1g
                        fe3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fe3.chiffre3.Text = chiffre3d
                            fe3.chiffre4.Text = chiffre1g
                        Else
                            fe3.chiffre3.Text = chiffre1g
                            fe3.chiffre4.Text = chiffre3d
                        End If
                        fe3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fe3.chiffre3.Text = chiffre3d
                            fe3.chiffre4.Text = chiffre1g
                        Else
                            fe3.chiffre3.Text = chiffre1g
                            fe3.chiffre4.Text = chiffre3d
                        End If
                        fe3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fe3.chiffre3.Text = chiffre3d
                            fe3.chiffre4.Text = chiffre1g
                        Else
                            fe3.chiffre3.Text = chiffre1g
                            fe3.chiffre4.Text = chiffre3d
                        End If
                        fe3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's left edge chiffre4g with this piece's right
                ' edge chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fe3.chiffre5.Text = chiffre4g
                        fe3.chiffre6.Text = chiffre1d
                        fe3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fe3.chiffre5.Text = chiffre4g
                            fe3.chiffre6.Text = chiffre1d
                        Else
                            fe3.chiffre5.Text = chiffre1d
                            fe3.chiffre6.Text = chiffre4g
                        End If
                        fe3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fe3.chiffre5.Text = chiffre4g
                            fe3.chiffre6.Text = chiffre1d
                        Else
                            fe3.chiffre5.Text = chiffre1d
                            fe3.chiffre6.Text = chiffre4g
                        End If
                        fe3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fe3.chiffre5.Text = chiffre4g
                            fe3.chiffre6.Text = chiffre1d
                        Else
                            fe3.chiffre5.Text = chiffre1d
                            fe3.chiffre6.Text = chiffre4g
                        End If
                        fe3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are disabled under the same rules as the other two
                ' attempts.
                If trd3 = 0 Then
                    fe3.chiffre3.Text = "/"
                    fe3.chiffre4.Text = "/"
                    fe3.resultat2.Text = "/"
                    fe3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fe3.chiffre5.Text = "/"
                    fe3.chiffre6.Text = "/"
                    fe3.resultat3.Text = "/"
                    fe3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fe3.total.Text = "/"
                    fe3.total.Enabled = False
                End If
                ' The multiplier prefixes apply only to rows that were filled.
                If chiffremultiple = 1 Then
                    fe3.m1.Text = CStr(nombrechiffre) + " x"
                    fe3.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        fe3.m3.Text = CStr(nombrechiffre) + " x"
                        fe3.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        fe3.m5.Text = CStr(nombrechiffre) + " x"
                        fe3.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece goes back to triangle53_1's position. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_2.Top = triangle53_1.Top
            triangle53_2.Left = triangle53_1.Left

        End If
        ' Every refusal path exits earlier, so reaching here with a flag set means the placement
        ' was kept. The shared counter then goes up by one, for example from 5 to 6, and is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
