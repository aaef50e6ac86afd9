' Handles the release of the draggable triangle piece triangle20_2 on Panel1. It tries to snap the
' piece to the right of, to the left of, or below an already placed odd-numbered piece, and checks
' that the colour codes of the touching sides agree. If they do, it opens a calculseul window
' holding up to three arithmetic exercises built from the matching side values. Placed pieces are
' recognised by Enabled = False, and the piece itself is disabled when it snaps, so it meets the
' same test later. A colour mismatch, or an overlap with another placed even-numbered piece, sends
' the piece back to triangle20_1's position and leaves the handler early. Shared class fields
' (operation, chiffremultiple, nombrechiffre, compteurtriangle and the chiffre values) carry state
' between the colour lookups, the exercise window and the placement counter.
Partial Public Class seul
    Inherits Form


    ''' <summary>
    ''' Runs on every mouse-up over the piece. Three attachment modes are tried in a fixed order:
    ''' the piece to the right of an anchor, then to its left, then beneath it. Each later mode runs
    ''' only if no earlier one attached. Any Exit Sub below skips both the exercise window and the
    ''' counter update at the end.
    ''' </summary>
    Private Sub triangle20_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_2.MouseUpEvent
        ' The right button swaps to triangle20_3. None of the checks below run after a right
        ' release.
        If e.button = 2 Then
            triangle20_2.Visible = False
            triangle20_3.Visible = True
            triangle20_3.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown; any other code besides 2 still runs the placement
        ' checks below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' For modes 1 to 3, these nine flags record whether the anchor (trg), the second neighbour
        ' (trd) and the third neighbour (trh) were found. They are cleared first so that the final
        ' checks reflect only this drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed side values of this piece for its g, d and h sides. Each exercise
        ' pairs one of them with the value read from the touching side of a neighbour; for
        ' example, in mode 1 the anchor's d value is paired with chiffre1g.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 1
        ' Mode 1 scans the candidate names triangle1_1 to triangle61_5 with odd suffixes only (1,
        ' 3, 5), which is 183 names, each compared against every control in Panel1. Even-suffixed
        ' pieces, including this one, are never anchors here.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control counts as an anchor, and only while the piece's
                        ' top is above socle1.Top minus one piece height. A drop lower than that
                        ' line never snaps in this mode.
                        If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter prefix "triangle", so for
                            ' triangle5_3 the key is "coul5_3d", which names the anchor's d side.
                            ' couleur is read right after couleur_triangle runs with this key.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels in both directions around the spot
                            ' one step (30 pixels) right of the anchor. Example: with the anchor
                            ' at Top 100, Left 200 and the piece dropped at Top 105, Left 225, the
                            ' differences are 5 and -5, so the piece snaps to Top 100, Left 230.
                            If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left + 30) <= 10 And triangle20_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 are accepted for the anchor's d side.
                                ' The loops keep going after a match, so a later qualifying anchor
                                ' near the new position can move the piece again. A later mismatch
                                ' inside the tolerance sends the piece back.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The side value is fetched the same way as the colour:
                                    ' chiffrage runs with chiffre set to the same key, and
                                    ' chiffred is then read into chiffre2d.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' searches below compare positions with strict equality, not
                                    ' with the 10-pixel tolerance.
                                    triangle20_2.Top = ctrl.Top
                                    triangle20_2.Left = ctrl.Left + 30
                                    triangle20_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the piece goes back to where triangle20_1
                                    ' sits, and the handler ends with no window and no counter
                                    ' change.
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Next, look for a second neighbour exactly one step to the right (Left + 30, same Top).
        ' Its g side meets this piece's d side and must have colour 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    ' The same 183 odd-suffixed names are scanned again; unlike the anchor scan,
                    ' there is no height test here.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Only exact positions count here, which works because the piece
                                ' was just snapped to exact coordinates. A neighbour one pixel off
                                ' is ignored.
                                If triangle20_2.Left + 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap: the piece
                                        ' returns to triangle20_1's spot and is enabled again,
                                        ' since it was disabled when it snapped.
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Look for a third neighbour directly above, exactly 53 pixels higher at the same Left.
        ' Its b side meets this piece's h side and must have colour 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        triangle20_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard rejects the drop if any disabled even-suffixed piece (_2, _4, _6)
        ' already occupies exactly the snapped spot. The name test keeps the piece, now disabled,
        ' from colliding with itself. The guard runs after the flags are set, but its early exit
        ' means they never reach the window or the counter.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                triangle20_2.Enabled = True
                                triangle20_2.Top = triangle20_1.Top
                                triangle20_2.Left = triangle20_1.Left
                                triangle20_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' At least one matching side exists, so a fresh calculseul window is opened for this drop
        ' and Timer2 and valide are set. Row 1 is filled from the anchor pair; rows 2 and 3 are
        ' filled only if their flags are set.
        If trg1 = 1 Then
            Dim seul As New calculseul
            seul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the exercise: 1 is addition in fixed order, 2 subtraction and 4
            ' division with the larger value first, and 3 multiplication in random order. Example
            ' for 2: chiffre2d = 4 and chiffre1g = 7 gives 7 - 4; on a tie, the else branch puts
            ' chiffre1g first. Any other value of operation leaves row 1 unfilled.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each picking one of the two operand orders.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's g value with this piece's d value, using the
            ' same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with this piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4b
                    seul.chiffre6.Text = chiffre1h
                    seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" and its result box is disabled so it cannot be
            ' answered. With neither row 2 nor row 3, the total box is disabled too.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled operand gets the prefix nombrechiffre followed
            ' by " x"; rows marked "/" are left without it.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 is tried only when mode 1 found no anchor. The piece sits one step to the left of
        ' an odd-suffixed anchor, so the anchor's g side (colour 3 or 4) meets this piece's d
        ' side.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance now applies around Left - 30.
                                ' Example: with the anchor at Left 200 and the piece dropped at
                                ' Left 175, the difference is 175 - 170 = 5, which is within
                                ' range, so the piece snaps to Left 170.
                                If triangle20_2.Top - ctrl.Top <= 10 And triangle20_2.Top - ctrl.Top >= -10 And triangle20_2.Left - (ctrl.Left - 30) <= 10 And triangle20_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_2.Top = ctrl.Top
                                        triangle20_2.Left = ctrl.Left - 30
                                        triangle20_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not read in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour is on the far side, exactly 30 pixels further left at the same
            ' Top. Its d side meets this piece's g side and must have colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour is above, with the same test as in mode 1: 53 pixels higher, b
            ' side colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle20_2.Top - 53 = ctrl3.Top And triangle20_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard as in mode 1 is applied to the mode 2 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                    triangle20_2.Enabled = True
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the window for mode 2, row 1 is the anchor's g against this piece's d, row 2 the
            ' left neighbour's d against this piece's g, and row 3 the upper neighbour's b against
            ' this piece's h.
            If trg2 = 1 Then
                Dim seul As New calculseul
                seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2g
                    seul.chiffre2.Text = chiffre1d
                    seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = ":"
                End If

                ' Row 2 of mode 2 mirrors mode 1, with the roles of d and g swapped.
                If trd2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 uses chiffre4b and chiffre1h exactly as mode 1 does, since the upper
                ' neighbour touches the same h side in both modes.
                If trh2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                ' Rows that were not found are blanked with "/" and disabled, as in mode 1.
                If trd2 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If
                ' These are the same multiplier labels as in mode 1, keyed on the mode 2 flags.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 is tried only when neither earlier mode attached. The piece hangs directly below
        ' an anchor, 53 pixels lower at the same Left, so the anchor's b side (colour 2 or 4)
        ' meets this piece's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around the anchor's Top + 53 and its
                                ' Left. Example: with the anchor at Top 100 and the piece dropped
                                ' at Top 160, the difference is 160 - 100 - 53 = 7, which is
                                ' within range, so the piece snaps to Top 153.
                                If triangle20_2.Top - ctrl.Top - 53 <= 10 And triangle20_2.Top - ctrl.Top - 53 >= -10 And triangle20_2.Left - ctrl.Left <= 10 And triangle20_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle20_2.Top = ctrl.Top + 53
                                        triangle20_2.Left = ctrl.Left
                                        triangle20_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle20_2.Top = triangle20_1.Top
                                        triangle20_2.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour to the left is at Left - 30 and the same Top; its d side, colour 1 or
            ' 4, meets this piece's g side.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle20_2.Left - 30 = ctrl2.Left And triangle20_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour to the right is at Left + 30 and the same Top; its g side, colour 3 or
            ' 4, meets this piece's d side. There is no upward search in this mode, since the
            ' anchor is the piece above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle20_2.Left + 30 = ctrl3.Left And triangle20_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle20_2.Top = triangle20_1.Top
                                            triangle20_2.Left = triangle20_1.Left
                                            triangle20_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard is applied to the mode 3 position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_2.Top = ctrl4.Top And triangle20_2.Left = ctrl4.Left And ctrl4.Name <> "triangle20_2" Then
                                    triangle20_2.Enabled = True
                                    triangle20_2.Top = triangle20_1.Top
                                    triangle20_2.Left = triangle20_1.Left
                                    triangle20_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the window for mode 3, row 1 is the anchor's b against this piece's h, row 2 the
            ' left neighbour's d against this piece's g, and row 3 the right neighbour's g against
            ' this piece's d.
            If trg3 = 1 Then
                Dim seul As New calculseul
                seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 pairs the anchor's b value with this piece's h value, under the same
                ' operation rules.
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2b
                    seul.chiffre2.Text = chiffre1h
                    seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's g value (chiffre4g) with this piece's d value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4g
                        seul.chiffre6.Text = chiffre1d
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If
                ' These are the multiplier labels, keyed on the mode 3 flags.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' If no mode attached, for example because no placed odd piece was within tolerance or the
        ' drop was below the socle line, the piece returns to triangle20_1's spot. The piece was
        ' never disabled in this case.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_2.Top = triangle20_1.Top
            triangle20_2.Left = triangle20_1.Left
        End If

        ' This counts a successful placement. It is reached only when a mode attached and no
        ' mismatch or overlap exited early, and the count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
