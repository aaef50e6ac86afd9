' Handles the mouse release of the draggable piece triangle15_6 on Panel1. It tries to snap the
' piece into a grid of pieces already placed, then opens a calculseul window of arithmetic rows
' built from the edges the piece touches. The handler tries three anchor placements in order (to
' the right of a placed piece, to the left of one, then below one) and stops at the first that
' snaps. Each attempt scans controls named triangleN_M, calls couleur_triangle and chiffrage with
' a key built from the neighbour's name, and keeps the results in form-level fields such as trg1,
' chiffre2d and chiffre4b. A colour mismatch or an occupied slot sends the piece back to
' triangle15_1's position and ends the handler before a window opens or the counter moves.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle15_6. A right release swaps in the other variant.
    ''' If nothing snaps, the piece returns to triangle15_1's position. A snap leaves the piece
    ''' disabled in place, opens one calculseul window and adds one to compteurtriangle. Every
    ''' button other than 2 goes through the snapping logic, not only button 1.
    ''' </summary>
    Private Sub triangle15_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_6.MouseUpEvent

        ' A right-button release hides this variant and shows triangle15_1 in its place. The handler
        ' leaves here, so the snap logic below does not run for a right-button release.
        If e.button = 2 Then

            triangle15_6.Visible = False
            triangle15_1.Visible = True
            triangle15_1.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears _mouseDown; any other non-right button still reaches the
        ' snapping code below and leaves _mouseDown as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The nine tr flags are not declared in this method, so they keep their values from
        ' earlier releases. Clearing them here stops a previous snap from opening a window or
        ' bumping the counter now. In each attempt, trg marks the anchor snap, and trd and trh
        ' mark the two extra contacts checked after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own fixed edge values, paired against neighbour values in the
        ' window rows: 4 against the neighbour 30 pixels to the left, 4 against the one 30 pixels
        ' to the right, and 5 against the one 53 pixels above. They are form-level fields, so they
        ' are set on each release rather than relied on from before.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1h = 5

        ' First attempt: look for a placed anchor whose slot 30 pixels to its right is near the
        ' drop point. Only the odd suffixes 1, 3 and 5 for numbers 1 to 61 are searched, so
        ' triangle15_6, with its even suffix, is never its own anchor.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' Example: a = 15 and b = 3 give "triangle15_3". The inner loop walks every Panel1
                ' control for each of the 183 names built here.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Disabled controls count as placed pieces, since a snap disables the
                        ' piece. The height test allows a snap only while the piece's Top is more
                        ' than one triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - (triangle1_1.Height) Then

                            ' Mid from position 9 skips the 8 characters of "triangle", so
                            ' "triangle15_3" yields "15_3" and couleur1 becomes "coul15_3d".
                            ' couleur is read right after couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Both offsets must be within ten pixels either way of the target slot
                            ' (anchor Top, anchor Left + 30). Example: an anchor at Left 100, Top
                            ' 200 and a release at Left 137, Top 195 give 137 - 130 = 7 and 195 -
                            ' 200 = -5, so the piece snaps to Left 130, Top 200.
                            If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left + 30) <= 10 And triangle15_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 or 4 accept a piece on this side of the
                                ' anchor; any other code counts as a mismatch.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with the same key, and its result is
                                    ' read from chiffred and kept in chiffre2d for row 1 of the
                                    ' window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle15_6.Top = ctrl.Top
                                    triangle15_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is what the scans
                                    ' of other pieces test. The neighbour checks later in this
                                    ' attempt compare exact coordinates against this snapped
                                    ' position.
                                    triangle15_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A mismatch returns the piece to triangle15_1's position and
                                    ' ends the handler. Enabled is still True here because it is
                                    ' only cleared on a match, so it needs no reset.
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, look for a placed neighbour on its right. No tolerance is used,
        ' because snapped pieces sit exactly on the grid.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a piece snapped at Left 130, Top 200 matches a placed
                                ' piece at exactly Left 160, Top 200; one pixel off records no
                                ' contact.
                                If triangle15_6.Left + 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                    ' The right neighbour must carry code 2 or 4 on its "g" key.
                                    ' Otherwise the snap is undone, and Enabled is set back to
                                    ' True because the piece was already disabled at the snap.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' A match does not stop the scan, so if several controls
                                        ' match, the last one scanned supplies chiffre3g.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third contact check: a placed odd-suffix piece at the same Left whose Top is exactly 53
        ' less, directly above. It must carry code 3 or 4 on its "b" key.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a piece at Top 200, Left 130 matches a placed piece at
                                ' exactly Top 147, Left 130.
                                If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the second attempt's
                                        ' upper-neighbour check, and each window reads it for row
                                        ' 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        triangle15_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the even suffixes 2, 4 and 6. If another placed piece sits at
        ' exactly the same Top and Left, the slot is taken: the piece goes back and the handler
        ' ends before any window opens or the counter changes.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test stops the piece matching itself once it is disabled.
                            ' The trg flags stay set here, but Exit Sub skips all code that reads
                            ' them.
                            If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                triangle15_6.Enabled = True
                                triangle15_6.Top = triangle15_1.Top
                                triangle15_6.Left = triangle15_1.Left
                                triangle15_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculseul window opens per successful anchor snap. Row 1 always holds the anchor
        ' pair; rows 2 and 3 hold the right and upper neighbours when they were found.
        If trg1 = 1 Then

            ' A new window is created on each snap; earlier windows are not closed here.
            Dim fenetre1 As New calculseul
            fenetre1.Show()

            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves row 1's numbers and sign untouched.
            If operation = 1 Then
                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first. Example: chiffre2d = 3 against
                ' chiffre1g = 4 shows "4 - 3"; on a tie the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is at least 0 and below 1, so 2 *
                ' Rnd() + 1 is at least 1 and below 3, and Int gives 1 or 2 with equal odds. This
                ' picks the order of the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same sign, ordering and random-swap rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h (5) under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4b
                    fenetre1.chiffre6.Text = chiffre1h
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If

            ' A row without a contact shows "/" in its number and result boxes, and its result box
            ' is disabled, so only rows with real pairs take answers.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If

            ' total is disabled only when both extra rows are empty, which leaves a single-row
            ' window without a total.
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the number labels of each row in use get nombrechiffre
            ' and " x" as their text; rows not in use keep their labels.
            If chiffremultiple = 1 Then

                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If

        ' Second attempt, run only when the first found no anchor. The target slot is 30 pixels to
        ' the left of a placed piece, the mirror of the first attempt.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - (triangle1_1.Height) Then

                                ' The key is built the same way but with the "g" suffix, so the
                                ' anchor's other edge is checked; it must carry code 2 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same ten-pixel window applies, now around (anchor Left - 30,
                                ' anchor Top). Example: an anchor at Left 100, Top 200 and a
                                ' release at Left 65, Top 208 give 65 - 70 = -5 and 8, so the
                                ' piece snaps to Left 70, Top 200.
                                If triangle15_6.Top - ctrl.Top <= 10 And triangle15_6.Top - ctrl.Top >= -10 And triangle15_6.Left - (ctrl.Left - 30) <= 10 And triangle15_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_6.Top = ctrl.Top
                                        triangle15_6.Left = ctrl.Left - 30
                                        triangle15_6.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the snap came from this attempt;
                                        ' nothing further on in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-side snap the anchor lies to the right, so this check looks 30 pixels
            ' to the left. The neighbour there must carry code 1 or 4 on its "d" key, and its
            ' value goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact equality again, since both pieces sit on the grid
                                    ' after snapping.
                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This upper-neighbour check is the same as the first attempt's and writes the same
            ' chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle15_6.Top - 53 = ctrl3.Top And triangle15_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy check as after the first attempt, now against the left-side snap
            ' position.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's chiffre2g with chiffre1d, because the anchor is on the
            ' right. Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then

                Dim fenetre2 As New calculseul
                fenetre2.Show()

                If operation = 1 Then
                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = ":"
                End If

                ' Row 2 uses chiffre3d against chiffre1g with the same ordering and random-swap
                ' rules; on a tie chiffre1g goes first.
                If trd2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 again pairs the upper neighbour's chiffre4b with chiffre1h.
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4b
                        fenetre2.chiffre6.Text = chiffre1h
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are filled with "/" and disabled, as in the first window.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If

                ' Labels get the same prefix as in the first window, only for the rows in use.
                If chiffremultiple = 1 Then

                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' Third attempt, run only when neither side attempt snapped. The piece is hung 53 pixels
        ' below a placed anchor, at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_6.Top < socle1.Top - (triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' 53 is subtracted from the vertical offset before the ten-pixel
                                ' test. Example: an anchor at Left 100, Top 200 and a release at
                                ' Left 96, Top 260 give 260 - 200 - 53 = 7 and 96 - 100 = -4, so
                                ' the piece snaps to Top 253, Left 100.
                                If triangle15_6.Top - ctrl.Top - 53 <= 10 And triangle15_6.Top - ctrl.Top - 53 >= -10 And triangle15_6.Left - ctrl.Left <= 10 And triangle15_6.Left - ctrl.Left >= -10 Then

                                    ' The anchor above must carry code 3 or 4 on its "b" key; the
                                    ' value read from chiffreb goes to chiffre2b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle15_6.Top = ctrl.Top + 53
                                        triangle15_6.Left = ctrl.Left
                                        triangle15_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_6.Top = triangle15_1.Top
                                        triangle15_6.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor above, both contacts are side neighbours. This one sits 30 pixels to
            ' the left and is checked on its "d" key (codes 1 or 4), with its value going to
            ' chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle15_6.Left - 30 = ctrl2.Left And triangle15_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The other side neighbour sits 30 pixels to the right and is checked on its "g" key
            ' (codes 2 or 4), with its value going to chiffre4g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle15_6.Left + 30 = ctrl3.Left And triangle15_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_6.Top = triangle15_1.Top
                                            triangle15_6.Left = triangle15_1.Left
                                            triangle15_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Occupancy check again, against the position below the anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle15_6.Top = ctrl4.Top And triangle15_6.Left = ctrl4.Left And ctrl4.Name <> "triangle15_6" Then
                                    triangle15_6.Enabled = True
                                    triangle15_6.Top = triangle15_1.Top
                                    triangle15_6.Left = triangle15_1.Left
                                    triangle15_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim fenetre3 As New calculseul
                fenetre3.Show()

                ' Row 1 pairs the anchor's chiffre2b with chiffre1h (5). Row 2 pairs the left
                ' neighbour's chiffre3d with chiffre1g, and row 3 pairs the right neighbour's
                ' chiffre4g with chiffre1d.
                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2b
                    fenetre3.chiffre2.Text = chiffre1h
                    fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = ":"
                End If

                ' Row 2: for "-" and ":" the larger of chiffre3d and chiffre1g goes first, and a
                ' tie puts chiffre1g first.
                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"
                    End If
                End If

                ' Row 3: for "-" and ":" the larger of chiffre4g and chiffre1d goes first, and a
                ' tie puts chiffre1d first.
                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4g
                        fenetre3.chiffre6.Text = chiffre1d
                        fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are filled with "/" and disabled, as in the other two windows.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If

        End If

        ' No attempt snapped, so the piece goes back to triangle15_1's position. Enabled stays as
        ' it was, since only a snap clears it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_6.Top = triangle15_1.Top
            triangle15_6.Left = triangle15_1.Left
        End If

        ' Each snap that passed every check adds exactly one to compteurtriangle, whichever
        ' attempt made it, and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
