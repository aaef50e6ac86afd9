' Handles the release of the draggable piece triangle46_2 on Panel1. It tries to fit the piece
' against pieces already placed, and when it fits it opens a calculseul window with the sums to
' solve. Up to three anchor sides are tried in turn: a neighbour to its left, then one to its
' right, then one above. Each later side is tried only if the earlier ones did not snap, and once
' a side snaps, the other two sides are checked for further neighbours. A side matches only when
' the neighbour's edge value, read through couleur_triangle, is in the accepted set; a mismatch or
' an overlap sends the piece back to triangle46_1's position. Pieces count as placed when Enabled
' is False, and the window pairs each neighbour's number from chiffrage with one of this piece's
' three fixed edge numbers.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The placement logic below runs for every button except the right one. A successful drop ends
    ''' with the counter increased; a rejected drop exits early with the piece moved back.
    ''' </summary>
    Private Sub triangle46_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_2.MouseUpEvent
        ' The right button hides this piece and shows triangle46_3 above the other controls. The
        ' placement checks below do not run for triangle46_2.
        If e.button = 2 Then

            triangle46_2.Visible = False
            triangle46_3.Visible = True
            triangle46_3.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown; any other button that is not the right one
            ' leaves it unchanged.
            _mouseDown = False

        End If

        ' The nine flags cover the three anchor attempts (1 left, 2 right, 3 above). trg records
        ' whether the anchor snapped, and trd and trh record whether the second and third
        ' neighbours matched. They are cleared on every release because every block below branches
        ' on them, and a value left from an earlier drop would select the wrong block or fill the
        ' wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this piece's three edges. chiffre1g (3) pairs with a neighbour on the
        ' left, chiffre1d (6) with a neighbour on the right, and chiffre1h (2) with the neighbour
        ' above.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 2
        ' Left-anchor search. It builds the names triangle1_1 to triangle61_5 with odd suffixes 1,
        ' 3, 5 (183 names) and compares each against every control in Panel1. triangle46_2 has an
        ' even suffix, so it is never its own candidate here, and names with no control are simply
        ' never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' Only disabled controls count as placed. The drop must also lie higher
                        ' than socle1.Top minus one piece height (triangle1_1.Height), so a drop
                        ' on or just above the base never snaps here.
                        If (ctrl.Enabled = False) And triangle46_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The trailing letter picks the
                            ' neighbour's edge, d for a neighbour on the left. couleur_triangle is
                            ' called with couleur1 set, and the test below reads couleur after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' Snap tolerance: Top must be within 10 px of the neighbour's Top, and
                            ' Left within 10 px of neighbour.Left + 30. Example: for a neighbour
                            ' at Left 200, Top 100, a drop at Left 237, Top 95 gives 7 and -5,
                            ' both within -10..10, so the piece snaps to Left 230, Top 100. A drop
                            ' at Left 241 gives 11 and fails.
                            If ((triangle46_2.Top - ctrl.Top <= 10) And (triangle46_2.Top - ctrl.Top >= -10)) And ((triangle46_2.Left - (ctrl.Left + 30) <= 10) And (triangle46_2.Left - (ctrl.Left + 30) >= -10)) Then


                                ' On this side only edge values 1 or 4 are accepted; any other
                                ' value on a neighbour in snap range rejects the drop. The scan
                                ' keeps going after a match, so later candidates are tested
                                ' against the already snapped position.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the same edge. The
                                    ' value read afterwards is chiffred, matching the d suffix,
                                    ' and it is kept in chiffre2d for the first row of the window.
                                    Call chiffrage()

                                    chiffre2d = chiffred
                                    triangle46_2.Top = ctrl.Top
                                    triangle46_2.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, using the same test
                                    ' the scans apply to other pieces.
                                    triangle46_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Rejected anchor: the piece takes triangle46_1's coordinates
                                    ' and the handler returns, so no window opens and the counter
                                    ' is not increased.
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '''''''''''''GAUCHE'''''''''''''
        If trg1 = 1 Then
            ' Second neighbour for the left anchor: a placed odd-suffix piece exactly 30 px to the
            ' right at the same Top. Unlike the anchor search, this test uses exact equality with
            ' no tolerance.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                ' The g edge of this neighbour is read because it faces the
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' Example: a piece snapped at Left 230, Top 100 matches a
                                ' neighbour at Left 260, Top 100.
                                If (triangle46_2.Left + 30 = ctrl2.Left) And (triangle46_2.Top = ctrl2.Top) Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()


                                        ' chiffrage was called with a g-suffixed name, so its
                                        ' number is read from chiffreg. The variable read after
                                        ' each call always follows the edge letter: d, g or b.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatched second neighbour undoes the snap: the piece
                                        ' moves back and is enabled again, so later scans no
                                        ' longer treat it as placed.
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '''''''''FIN GAUCHE
        '''''''''DEBUT BAS
        If trg1 = 1 Then
            ' Third neighbour: a placed odd-suffix piece at the same Left whose Top is exactly 53
            ' px smaller, i.e. directly above. A piece at Top 100 matches a neighbour at Top 47.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()

                                If (triangle46_2.Top - 53 = ctrl3.Top) And (triangle46_2.Left = ctrl3.Left) Then

                                    ' All values 1 to 4 pass on this edge, so only a value outside
                                    ' that range rejects the placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' Rejection here also restores Enabled, undoing the snap
                                        ' made by the anchor search.
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        triangle46_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: if a placed even-suffix piece (triangle1_2 to triangle61_6) sits at
        ' exactly this piece's Top and Left, the drop is undone. It runs whether or not the left
        ' anchor snapped, and before any window is built, so a collision never produces sums.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' The name test keeps the piece from colliding with itself, since
                            ' triangle46_2 is among the scanned even names and is disabled after a
                            ' snap.
                            If (triangle46_2.Top = ctrl4.Top) And (triangle46_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle46_2") Then
                                triangle46_2.Enabled = True
                                triangle46_2.Top = triangle46_1.Top
                                triangle46_2.Left = triangle46_1.Left
                                triangle46_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next


        ' Window for the left anchor. Row 1 always pairs chiffre2d with 3, while rows 2 and 3 are
        ' filled only when trd1 or trh1 was set.
        If trg1 = 1 Then

            ' A new calculseul form is created for each successful drop. Show is modeless, so the
            ' labels are filled after the form appears and the handler does not wait for it.
            Dim calculseul As New calculseul

            calculseul.Show()

            ' operation selects the sign of every row: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division shown as ":".
            If operation = 1 Then
                calculseul.chiffre1.Text = (chiffre2d)
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            End If
            If operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. chiffre2d 5 shows 5 - 3, and chiffre2d 2 shows 3 - 2. On a tie the
                ' Else branch runs, which shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = (chiffre2d)
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = (chiffre2d)
                End If
                calculseul.signe1.Text = "-"
            End If
            If operation = 3 Then
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' equal chance. The draw only decides the order of the two factors. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = (chiffre2d)
                End If
                calculseul.signe1.Text = "x"

            End If
            If operation = 4 Then
                ' Division orders the pair like subtraction, with the larger number first.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = (chiffre1g)
                Else
                    calculseul.chiffre1.Text = (chiffre1g)
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with 6, using the same ordering and
            ' random-order rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = (chiffre3g)
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = (chiffre3g)
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = (chiffre1d)
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"

                End If
                If operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"

                End If
            End If


            ' Row 3 pairs the above neighbour's chiffre4b with 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = (chiffre4b)
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = (chiffre4b)
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = (chiffre1h)
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"

                End If
                If operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"

                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result box.
            ' The result box is disabled so nothing can be entered for that row.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total field also shows "/" and is disabled.
            If (trd1 = 0) And (trh1 = 0) Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels. Rows left as "/" keep their m labels as they were.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        '''''''''''''DROITE'''''''''''''
        If trg1 = 0 Then
            ' Right anchor, tried only when the left anchor did not snap. The target is
            ' neighbour.Left - 30 within 10 px, so the piece lands to the neighbour's left, and
            ' the neighbour's g edge must read 2 or 4. Example: a neighbour at Left 300 gives a
            ' target Left of 270.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And triangle46_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                If ((triangle46_2.Top - ctrl.Top <= 10) And (triangle46_2.Top - ctrl.Top >= -10)) And ((triangle46_2.Left - (ctrl.Left - 30) <= 10) And (triangle46_2.Left - (ctrl.Left - 30) >= -10)) Then


                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The right neighbour's number is paired later with
                                        ' chiffre1d (6).
                                        chiffre2g = chiffreg
                                        triangle46_2.Top = ctrl.Top
                                        triangle46_2.Left = ctrl.Left - 30
                                        triangle46_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this method never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for the right anchor lies exactly 30 px to the left. Its d edge
            ' must be 1 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (triangle46_2.Left - 30 = ctrl2.Left) And (triangle46_2.Top = ctrl2.Top) Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' As in the left-anchor block, a mismatch restores the
                                            ' position and Enabled before returning.
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '''''''''''FIN DROITE''''''''
            '''''''''''baas'''''''''''
            If trg2 = 1 Then
                ' Third neighbour, directly above, as in the left-anchor block. It reuses
                ' chiffre4b, and only one anchor block reaches its window per drop.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If (triangle46_2.Top - 53 = ctrl3.Top) And (triangle46_2.Left = ctrl3.Left) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard, repeated because this block may have moved the piece. It also
            ' runs when this anchor did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle46_2.Top = ctrl4.Top) And (triangle46_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle46_2") Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for the right anchor: row 1 pairs chiffre2g with 6, row 2 chiffre3d with 3,
            ' and row 3 chiffre4b with 2. Ordering, random order and "/" placeholders follow the
            ' left-anchor window.
            If trg2 = 1 Then

                Dim calculseul As New calculseul


                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = (chiffre2g)
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = (chiffre2g)
                    End If
                    calculseul.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = (chiffre2g)
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = (chiffre1d)
                        calculseul.chiffre2.Text = chiffre2g

                    End If
                    calculseul.signe1.Text = "x"

                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If

                ' Row 2 depends on trd2 here, the flag set by this block's left-neighbour search.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = (chiffre3d)
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculseul.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"

                    End If
                End If


                ' Row 3 depends on trh2, set by this block's search for a neighbour above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = (chiffre4b)
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = (chiffre4b)
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = (chiffre1h)
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"

                    End If
                    If operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If


                ' Missing rows get "/" and a disabled result box, keyed on this block's own flags.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The m labels follow the same rule as the left-anchor window, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        '''''''''''''HAUT'''''''''''''
        If trg1 = 0 And trg2 = 0 Then
            ' Above anchor, tried only if neither side anchor snapped. The piece must be within 10
            ' px of neighbour.Top + 53 and of neighbour.Left. Example: a neighbour at Top 40 with
            ' a drop at Top 100 gives 100 - 40 - 53 = 7, so it snaps to Top 93. The neighbour's b
            ' edge accepts values 1 to 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And triangle46_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                If ((triangle46_2.Top - ctrl.Top - 53 <= 10) And (triangle46_2.Top - ctrl.Top - 53 >= -10)) And ((triangle46_2.Left - ctrl.Left <= 10) And (triangle46_2.Left - ctrl.Left >= -10)) Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()

                                        chiffre2b = chiffreb
                                        ' The snap sets exactly neighbour.Top + 53, the same
                                        ' offset the other blocks use when they look for a piece
                                        ' above.
                                        triangle46_2.Top = ctrl.Top + 53
                                        triangle46_2.Left = ctrl.Left
                                        triangle46_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle46_2.Top = triangle46_1.Top
                                        triangle46_2.Left = triangle46_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Neighbour exactly 30 px to the left. Its d edge must be 1 or 4, and its number
            ' becomes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()


                                    If (triangle46_2.Left - 30 = ctrl2.Left) And (triangle46_2.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour exactly 30 px to the right. Its g edge must be 2 or 4, and its number
            ' becomes chiffre4g. In this block trh3 marks this side neighbour, not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()


                                    If (triangle46_2.Left + 30 = ctrl3.Left) And (triangle46_2.Top = ctrl3.Top) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle46_2.Top = triangle46_1.Top
                                            triangle46_2.Left = triangle46_1.Left
                                            triangle46_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the above anchor, with the same exact-position and self-exclusion
            ' rules.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle46_2.Top = ctrl4.Top) And (triangle46_2.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle46_2") Then
                                    triangle46_2.Enabled = True
                                    triangle46_2.Top = triangle46_1.Top
                                    triangle46_2.Left = triangle46_1.Left
                                    triangle46_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for the above anchor: row 1 pairs chiffre2b with 2, row 2 chiffre3d with 3,
            ' and row 3 chiffre4g with 6.
            If trg3 = 1 Then

                Dim calculseul As New calculseul

                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = (chiffre2b)
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = (chiffre1h)
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = (chiffre2b)
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = (chiffre2b)
                    End If
                    calculseul.signe1.Text = "x"

                End If
                If operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 depends on trd3, row 3 on trh3. Subtraction and division again put the
                ' larger number first.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = (chiffre3d)
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = (chiffre3d)
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculseul.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = (chiffre1g)
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    End If
                    If operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"

                    End If
                End If


                ' Row 3 takes the right neighbour's chiffre4g with 6, so the side numbers fill
                ' rows 2 and 3 in this block.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = (chiffre4g)
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = (chiffre4g)
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = (chiffre1d)
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"

                    End If
                    If operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"

                    End If
                End If
                ' Placeholders and disabled result boxes for rows this block could not fill.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The m labels are filled only for rows that have a matching neighbour.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor snapped on any side, so the piece returns to triangle46_1's position. Rejected
        ' and overlapping drops never reach this point because they exit earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_2.Top = triangle46_1.Top
            triangle46_2.Left = triangle46_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows the new count in
        ' compteur. At most one of the three anchor flags can be set per drop, so a drop counts
        ' once.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
