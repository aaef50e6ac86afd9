' Snaps the draggable triangle51_6 against an already placed piece on Panel1 when a mouse button
' other than the right one is released, and on success opens a new calculseul sheet of up to three
' arithmetic rows. Three placements are tried in order: right of a placed piece, left of it, then
' below it, each only if the earlier ones found nothing. After a snap, exact neighbours on the
' piece's other sides are looked up, and their numbers are read through couleur_triangle and
' chiffrage. Rejected or overlapping drops send the piece back to triangle51_1's position;
' accepted ones advance compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on release of any mouse button over triangle51_6. e.button carries the button number,
    ''' and 1 is taken here as the left button.
    ''' </summary>
    Private Sub triangle51_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_6.MouseUpEvent
        ' Button 2 is the right button, and it swaps this piece for triangle51_1. The placement
        ' checks below do not run afterwards.
        If e.button = 2 Then
            triangle51_6.Visible = False
            triangle51_1.Visible = True
            ' BringToFront puts triangle51_1 at the top of its container's z-order, so no other
            ' control covers it.
            triangle51_1.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' _mouseDown is cleared only for button 1. Any other value apart from 2 leaves it as
            ' it is but still goes on to the placement checks below.
            _mouseDown = False
        End If

        ' The nine flags record, for each of the three attempts, whether the placement itself
        ' (trg), the second-side neighbour (trd) and the third-side neighbour (trh) were found.
        ' They are not declared in this handler, so they are zeroed here; otherwise a previous
        ' drop's result would leak into the sheets built below and into the counter update at the
        ' end.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers this piece contributes, one per side. chiffre1g is always paired
        ' with a value read from a neighbour's d side, chiffre1d with a g side, and chiffre1h with
        ' a b side. For example, with operation = 1 and a right-side placement that reads 3, row 1
        ' becomes 3 + 1.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 5

        ' First attempt: place this piece just to the right of a placed piece. Only the
        ' odd-numbered names triangle1_1 to triangle61_5 are candidates, and each of the 183 names
        ' costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed piece is recognised by Enabled = False. The height test accepts
                        ' only drops whose top is more than one piece height (taken from
                        ' triangle1_1) above socle1's top. A lower drop matches nothing in any of
                        ' the three attempts and is reset at the end.
                        If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur1 is set before
                            ' couleur_triangle is called, and couleur is read right after it. The
                            ' key is built for every placed candidate, even one too far away to
                            ' match.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' The piece snaps when its top is within 10 px of the candidate's top
                            ' and its left is within 10 px of candidate.Left + 30. Example: a
                            ' candidate at Left 100, Top 200 and a drop at Left 135, Top 195 give
                            ' differences of 5 and -5, so the piece moves to Left 130, Top 200.
                            If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= -10 And triangle51_6.Left - (ctrl.Left + 30) <= 10 And triangle51_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 1 to 4 accepts a neighbour on the candidate's d
                                ' side. Any other value rejects the drop outright, even if a later
                                ' candidate in the scan would have matched.
                                If ((couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4)) Then
                                    ' chiffrage is given the same key through chiffre. Its d-side
                                    ' result in chiffred is copied into chiffre2d, which row 1 of
                                    ' the sheet uses.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_6.Top = ctrl.Top
                                    triangle51_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' candidates are recognised. The scan keeps going after this,
                                    ' now comparing against the snapped position.
                                    triangle51_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This is a rejected match. The piece goes back to
                                    ' triangle51_1's position and the handler stops, so no sheet
                                    ' is opened and the counter is unchanged.
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next
        ' Right-hand neighbour search, run only when the first attempt snapped. It reads the g
        ' side of the piece found there.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' The comparison is exact here, unlike the ±10 px tolerance of the
                                ' placement scan. A neighbour counts only if it sits precisely 30
                                ' px to the right at the same top.
                                If triangle51_6.Left + 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                    ' Only a couleur of 1 or 4 accepts a g-side neighbour, and the
                                    ' value read goes to chiffre3g for row 2.
                                    If ((couleur = 1) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here must undo the snap. The piece was
                                        ' disabled as placed, so it is enabled again as well as
                                        ' moved back.
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Upper neighbour search: a placed piece exactly 53 px higher at the same left. Its b side
        ' is read into chiffre4b for row 3 when couleur is 3 or 4. Example: for a piece snapped at
        ' Left 130, Top 200, the neighbour must be at Left 130, Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()

                                If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                    If ((couleur = 3) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs whether or not the first attempt snapped. If any placed
        ' even-numbered piece already sits at exactly this position, the drop is undone. The name
        ' test keeps triangle51_6 itself from matching: it is even-numbered and was just disabled
        ' by the snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_6" Then
                                triangle51_6.Enabled = True
                                triangle51_6.Top = triangle51_1.Top
                                triangle51_6.Left = triangle51_1.Left
                                triangle51_6.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The sheet is built only after all neighbour searches and the overlap guard have passed.
        ' Each row pairs a number read from a neighbour with this piece's number on the touching
        ' side, arranged according to operation.
        If trg1 = 1 Then      'creer une nouvelle fiche calcul
            Dim monform As New calculseul()
            ' A new sheet is created for each successful drop. It is shown first, and every field
            ' below is then written on the already visible instance.
            monform.Show()
            ' Operation 1 keeps the neighbour's number first. Operations 2 and 4 put the greater
            ' value, as compared by >, first. Operation 3 picks the order at random. If operation
            ' is none of 1 to 4, no branch writes this row.
            If operation = 1 Then
                monform.chiffre1.Text = chiffre2d
                monform.chiffre2.Text = chiffre1g
                monform.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    monform.chiffre1.Text = chiffre2d
                    monform.chiffre2.Text = chiffre1g
                Else
                    monform.chiffre1.Text = chiffre1g
                    monform.chiffre2.Text = chiffre2d
                End If
                monform.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds. Randomize with no argument reseeds from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    monform.chiffre1.Text = chiffre2d
                    monform.chiffre2.Text = chiffre1g
                Else
                    monform.chiffre1.Text = chiffre1g
                    monform.chiffre2.Text = chiffre2d
                End If
                monform.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    monform.chiffre1.Text = chiffre2d
                    monform.chiffre2.Text = chiffre1g
                Else
                    monform.chiffre1.Text = chiffre1g
                    monform.chiffre2.Text = chiffre2d
                End If

                monform.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's g value with chiffre1d, using the same
            ' ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    monform.chiffre3.Text = chiffre3g
                    monform.chiffre4.Text = chiffre1d
                    monform.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        monform.chiffre3.Text = chiffre3g
                        monform.chiffre4.Text = chiffre1d
                    Else
                        monform.chiffre3.Text = chiffre1d
                        monform.chiffre4.Text = chiffre3g
                    End If
                    monform.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so in a multiplication sheet the rows
                    ' can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monform.chiffre3.Text = chiffre3g
                        monform.chiffre4.Text = chiffre1d
                    Else
                        monform.chiffre3.Text = chiffre1d
                        monform.chiffre4.Text = chiffre3g
                    End If

                    monform.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        monform.chiffre3.Text = chiffre3g
                        monform.chiffre4.Text = chiffre1d
                    Else
                        monform.chiffre3.Text = chiffre1d
                        monform.chiffre4.Text = chiffre3g
                    End If
                    monform.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    monform.chiffre5.Text = chiffre4b
                    monform.chiffre6.Text = chiffre1h
                    monform.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        monform.chiffre5.Text = chiffre4b
                        monform.chiffre6.Text = chiffre1h
                    Else
                        monform.chiffre5.Text = chiffre1h
                        monform.chiffre6.Text = chiffre4b
                    End If
                    monform.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monform.chiffre5.Text = chiffre4b
                        monform.chiffre6.Text = chiffre1h
                    Else
                        monform.chiffre5.Text = chiffre1h
                        monform.chiffre6.Text = chiffre4b
                    End If
                    monform.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        monform.chiffre5.Text = chiffre4b
                        monform.chiffre6.Text = chiffre1h
                    Else
                        monform.chiffre5.Text = chiffre1h
                        monform.chiffre6.Text = chiffre4b
                    End If
                    monform.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is shown as "/" and its result box is disabled, so only rows
            ' with two numbers remain to be answered. The total is disabled only when rows 2 and 3
            ' are both missing.
            If trd1 = 0 Then
                monform.chiffre3.Text = "/"
                monform.chiffre4.Text = "/"
                monform.resultat2.Text = "/"
                monform.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                monform.chiffre5.Text = "/"
                monform.chiffre6.Text = "/"
                monform.resultat3.Text = "/"
                monform.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                monform.total.Text = "/"
                monform.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's two operands get a label built from
            ' nombrechiffre followed by " x". Row 1 always has both numbers; rows 2 and 3 are
            ' labelled only when their neighbour was found.
            If chiffremultiple = 1 Then
                monform.m1.Text = nombrechiffre & " x"
                monform.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    monform.m3.Text = nombrechiffre & " x"
                    monform.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    monform.m5.Text = nombrechiffre & " x"
                    monform.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, run only when the first did not snap: place the piece just to the left
        ' of a placed piece, within 10 px of candidate.Left - 30 and of its top. The candidate's g
        ' side (couleur 1 or 4) is read into chiffre2g. Example: a candidate at Left 100, Top 200
        ' and a drop at Left 62, Top 206 give differences of -8 and 6, so the piece snaps to Left
        ' 70, Top 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= -10 And triangle51_6.Left - (ctrl.Left - 30) <= 10 And triangle51_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If ((couleur = 1) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_6.Top = ctrl.Top
                                        triangle51_6.Left = ctrl.Left - 30
                                        triangle51_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' A nearby candidate whose couleur is neither 1 nor 4 ends
                                        ' the handler at once, with the piece back at
                                        ' triangle51_1's position.
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now to the left of the candidate, its other horizontal neighbour sits
            ' exactly 30 px further left. That piece's d side (couleur 1 to 4) gives chiffre3d for
            ' row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        If ((couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4)) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If


            ' This upper neighbour search is identical to the first attempt's: b side, couleur 3
            ' or 4, value into chiffre4b for row 3.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()

                                    If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                        If ((couleur = 3) Or (couleur = 4)) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard, now applied to the left-side placement. If this
            ' attempt also found nothing, it checks the unsnapped drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' This is the sheet for a left-side placement. Row 1 pairs the candidate's g value
            ' with chiffre1d, row 2 pairs the left neighbour's d value with chiffre1g, and row 3
            ' pairs the upper neighbour's b value with chiffre1h.
            If trg2 = 1 Then      'creer une nouvelle fiche calcul
                Dim monform As New calculseul()
                monform.Show()
                If operation = 1 Then
                    monform.chiffre1.Text = chiffre2g
                    monform.chiffre2.Text = chiffre1d
                    monform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        monform.chiffre1.Text = chiffre2g
                        monform.chiffre2.Text = chiffre1d
                    Else
                        monform.chiffre1.Text = chiffre1d
                        monform.chiffre2.Text = chiffre2g
                    End If
                    monform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monform.chiffre1.Text = chiffre2g
                        monform.chiffre2.Text = chiffre1d
                    Else
                        monform.chiffre1.Text = chiffre1d
                        monform.chiffre2.Text = chiffre2g
                    End If
                    monform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        monform.chiffre1.Text = chiffre2g
                        monform.chiffre2.Text = chiffre1d
                    Else
                        monform.chiffre1.Text = chiffre1d
                        monform.chiffre2.Text = chiffre2g
                    End If
                    monform.signe1.Text = ":"
                End If
                ' Row 2 comes from the left neighbour here, so its partner is chiffre1g, this
                ' piece's number on its left side.
                If trd2 = 1 Then
                    If operation = 1 Then
                        monform.chiffre3.Text = chiffre3d
                        monform.chiffre4.Text = chiffre1g
                        monform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built exactly as in the first sheet, because the upper neighbour search
                ' is the same.
                If trh2 = 1 Then
                    If operation = 1 Then
                        monform.chiffre5.Text = chiffre4b
                        monform.chiffre6.Text = chiffre1h
                        monform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            monform.chiffre5.Text = chiffre4b
                            monform.chiffre6.Text = chiffre1h
                        Else
                            monform.chiffre5.Text = chiffre1h
                            monform.chiffre6.Text = chiffre4b
                        End If
                        monform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monform.chiffre5.Text = chiffre4b
                            monform.chiffre6.Text = chiffre1h
                        Else
                            monform.chiffre5.Text = chiffre1h
                            monform.chiffre6.Text = chiffre4b
                        End If
                        monform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            monform.chiffre5.Text = chiffre4b
                            monform.chiffre6.Text = chiffre1h
                        Else
                            monform.chiffre5.Text = chiffre1h
                            monform.chiffre6.Text = chiffre4b
                        End If
                        monform.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    monform.chiffre3.Text = "/"
                    monform.chiffre4.Text = "/"
                    monform.resultat2.Text = "/"
                    monform.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    monform.chiffre5.Text = "/"
                    monform.chiffre6.Text = "/"
                    monform.resultat3.Text = "/"
                    monform.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    monform.total.Text = "/"
                    monform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    monform.m1.Text = nombrechiffre & " x"
                    monform.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        monform.m3.Text = nombrechiffre & " x"
                        monform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        monform.m5.Text = nombrechiffre & " x"
                        monform.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, run only when neither horizontal placement snapped: place the piece
        ' directly below a placed piece. The tolerance test subtracts 53, so the target top is
        ' candidate.Top + 53. Example: a candidate at Left 100, Top 200 and a drop at Left 96, Top
        ' 258 give 258 - 200 - 53 = 5 and -4, so the piece snaps to Left 100, Top 253.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                If triangle51_6.Top - ctrl.Top - 53 <= 10 And triangle51_6.Top - ctrl.Top - 53 >= -10 And triangle51_6.Left - ctrl.Left <= 10 And triangle51_6.Left - ctrl.Left >= -10 Then
                                    ' Only a couleur of 3 or 4 accepts the candidate's b side. The
                                    ' value goes to chiffre2b for row 1, paired with chiffre1h.
                                    If ((couleur = 3) Or (couleur = 4)) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_6.Top = ctrl.Top + 53
                                        triangle51_6.Left = ctrl.Left
                                        triangle51_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' This looks for the left neighbour of the piece placed below: exactly 30 px to the
            ' left, d side, with the value into chiffre3d and trd3, filling row 2 against
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        If ((couleur = 1) Or (couleur = 2) Or (couleur = 3) Or (couleur = 4)) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If


            ' The third-side search here looks right, not up: a piece exactly 30 px to the right,
            ' g side, couleur 1 or 4, with the value into chiffre4g. trh3 therefore marks a right
            ' neighbour, and it fills row 3 against chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle51_6.Left + 30 = ctrl3.Left And triangle51_6.Top = ctrl3.Top Then
                                        If ((couleur = 1) Or (couleur = 4)) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard for the placement below. If this attempt also failed, it checks the
            ' raw drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' This is the sheet for a placement below. Row 1 is chiffre2b with chiffre1h, row 2 is
            ' chiffre3d with chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then      'creer une nouvelle fiche calcul
                Dim monform As New calculseul()
                monform.Show()
                If operation = 1 Then
                    monform.chiffre1.Text = chiffre2b
                    monform.chiffre2.Text = chiffre1h
                    monform.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        monform.chiffre1.Text = chiffre2b
                        monform.chiffre2.Text = chiffre1h
                    Else
                        monform.chiffre1.Text = chiffre1h
                        monform.chiffre2.Text = chiffre2b
                    End If
                    monform.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        monform.chiffre1.Text = chiffre2b
                        monform.chiffre2.Text = chiffre1h
                    Else
                        monform.chiffre1.Text = chiffre1h
                        monform.chiffre2.Text = chiffre2b
                    End If
                    monform.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        monform.chiffre1.Text = chiffre2b
                        monform.chiffre2.Text = chiffre1h
                    Else
                        monform.chiffre1.Text = chiffre1h
                        monform.chiffre2.Text = chiffre2b
                    End If
                    monform.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        monform.chiffre3.Text = chiffre3d
                        monform.chiffre4.Text = chiffre1g
                        monform.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            monform.chiffre3.Text = chiffre3d
                            monform.chiffre4.Text = chiffre1g
                        Else
                            monform.chiffre3.Text = chiffre1g
                            monform.chiffre4.Text = chiffre3d
                        End If
                        monform.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        monform.chiffre5.Text = chiffre4g
                        monform.chiffre6.Text = chiffre1d
                        monform.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            monform.chiffre5.Text = chiffre4g
                            monform.chiffre6.Text = chiffre1d
                        Else
                            monform.chiffre5.Text = chiffre1d
                            monform.chiffre6.Text = chiffre4g
                        End If
                        monform.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            monform.chiffre5.Text = chiffre4g
                            monform.chiffre6.Text = chiffre1d
                        Else
                            monform.chiffre5.Text = chiffre1d
                            monform.chiffre6.Text = chiffre4g
                        End If
                        monform.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            monform.chiffre5.Text = chiffre4g
                            monform.chiffre6.Text = chiffre1d
                        Else
                            monform.chiffre5.Text = chiffre1d
                            monform.chiffre6.Text = chiffre4g
                        End If
                        monform.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    monform.chiffre3.Text = "/"
                    monform.chiffre4.Text = "/"
                    monform.resultat2.Text = "/"
                    monform.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    monform.chiffre5.Text = "/"
                    monform.chiffre6.Text = "/"
                    monform.resultat3.Text = "/"
                    monform.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    monform.total.Text = "/"
                    monform.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    monform.m1.Text = nombrechiffre & " x"
                    monform.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        monform.m3.Text = nombrechiffre & " x"
                        monform.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        monform.m5.Text = nombrechiffre & " x"
                        monform.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt snapped, for example because the drop was below the height limit or no placed
        ' piece was within range. The piece returns to triangle51_1's position, and its Enabled
        ' state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_6.Top = triangle51_1.Top
            triangle51_6.Left = triangle51_1.Left
        End If

        ' This is reached only if no rejection or overlap exited earlier. At most one of trg1,
        ' trg2 and trg3 can be 1, because each later attempt runs only while the earlier flags are
        ' 0, so the counter rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
