' Handles the release of the draggable piece triangle48_4 on the jeua3 form. A right-button
' release swaps it for triangle48_5; any other release tries to snap it next to a piece already
' placed in Panel1 and builds arithmetic exercises from the numbers on the edges that touch. Three
' attempts run in order: to the right of a placed piece, to its left, then below it, and each
' later attempt runs only if the earlier ones found no anchor. Within each attempt, a ±10 px
' anchor search is followed by exact-position searches for more neighbours and an overlap check.
' Edge colours and numbers pass through shared variables (couleur1 and couleur, chiffre and
' chiffreg, chiffred, chiffreb) around calls to couleur_triangle and chiffrage, so each name must
' be set before its call. A successful anchor opens a calculseul form with one to three equation
' rows and increments the placement counter, while a rejected contact sends the piece back to
' triangle48_1's position.
Option Explicit On

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle48_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_4.MouseUpEvent
        ' Right button swaps this piece for triangle48_5 and brings that one to the front. The
        ' placement checks below do not run for triangle48_4.
        If e.button = 2 Then
            triangle48_4.Visible = False
            triangle48_5.Visible = True
            triangle48_5.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears _mouseDown. A button value other than 1 or 2 skips that step but
        ' still runs all the placement logic below, leaving the drag flag as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These nine flags live outside this handler, so each release must zero them before any
        ' search; otherwise a match from an earlier drop would open an equation form or bump the
        ' counter. Set 1 is for landing right of a placed piece, set 2 for landing left of one,
        ' set 3 for landing below one. In each set, g marks the anchor contact, and d and h mark
        ' the extra neighbour contacts.
        trg1 = 0 'variable test pour déterminer qu'il y a eu chiffre à gauche
        trd1 = 0
        trh1 = 0
        trg2 = 0 'variable test pour déterminer qu'il y a eu chiffre à gauche
        trd2 = 0
        trh2 = 0
        trg3 = 0 'variable test pour déterminer qu'il y a eu chiffre à gauche
        trd3 = 0
        trh3 = 0
        ' These are the edge numbers of this piece: 7 on its g edge, 2 on its d edge, 4 on its h
        ' edge. Each equation row pairs one of them with the number read from the touching edge of
        ' a placed neighbour.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 4
        ' First attempt: find a placed piece (suffix 1, 3 or 5, Enabled = False) lying about 30 px
        ' left of this one, so this piece sits to its right. The names triangle1_1 to triangle61_5
        ' are built and compared with every control in Panel1, and a name with no control is
        ' simply never matched.
        For a = 1 To 61 'triangle gauche
            For b = 1 To 5 Step 2
                triangle = "triangle" & (a) & "_" & (b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Enabled = False is how a placed piece is recognised. The drop must also
                        ' end higher than socle1.Top minus one piece height, so a piece released
                        ' at or below that line is never anchored by this search.
                        If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 keeps everything after the 8 letters of
                            ' "triangle", whatever its length: triangle48_3 gives 48_3, so
                            ' couleur1 becomes coul48_3d, the name of that neighbour's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The window is ±10 px on both axes. Example: a neighbour at Top 200,
                            ' Left 100 and a drop at Top 205, Left 137 give 205 - 200 = 5 and 137
                            ' - 130 = 7, both in range. The piece therefore matches and snaps to
                            ' Top 200, Left 130.
                            If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left + 30) <= 10 And triangle48_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The colour is checked only once the piece is close enough. A d
                                ' edge accepts couleur 3 or 4; any other value sends the piece
                                ' back and ends the handler at once.
                                If couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                    ' chiffrage works from the name placed in chiffre; the value
                                    ' then read from chiffred becomes the neighbour's operand in
                                    ' the first equation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact position matters because the neighbour
                                    ' and overlap searches below test Top and Left for exact
                                    ' equality, with no tolerance.
                                    triangle48_4.Top = ctrl.Top
                                    triangle48_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. For the same reason
                                    ' every overlap scan excludes the name triangle48_4: this
                                    ' piece has an even suffix and, once disabled, would otherwise
                                    ' match itself.
                                    triangle48_4.Enabled = False
                                    trg1 = 1 'indique qu'il y a un chiffre à gauche

                                Else
                                    ' The contact is rejected: the piece returns to triangle48_1's
                                    ' current position and the handler stops, so no equation form
                                    ' opens and the counter is not touched.
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second contact for set 1: a placed odd-suffix piece exactly 30 px to the right on the
        ' same row. Its g edge touches this piece's d edge.
        If trg1 = 1 Then
            For c = 1 To 61 'triangle droit
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This is an exact match against the snapped position. Continuing
                                ' the example, it needs a control at Top 200, Left 160.
                                If triangle48_4.Left + 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                    ' A g edge accepts couleur 1 to 4. The number read from
                                    ' chiffreg is later paired with this piece's own d number.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1 'indique qu'il y a un chiffre à droite

                                    Else
                                        ' The snap has already disabled the piece, so this reject
                                        ' also re-enables it to make it movable again.
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third contact for set 1: a placed odd-suffix piece exactly one row higher (53 px) in the
        ' same column, read through its b edge.
        If trg1 = 1 Then
            For f = 1 To 61 'triangle du haut
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & (f) & "_" & (g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the piece snapped to Top 200, Left 130, this needs a
                                ' control at Top 147, Left 130.
                                If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then

                                    ' A b edge accepts only couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then 'si couleur bleu ou rouge
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        triangle48_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a placed even-suffix piece (2, 4 or 6) at exactly this position, other
        ' than this piece, means the spot is taken, so the piece is re-enabled and sent back. It
        ' runs whether or not the first search snapped the piece; without a snap it compares the
        ' raw drop position.
        For h = 1 To 61 'triangle du bas
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                triangle48_4.Enabled = True
                                triangle48_4.Top = triangle48_1.Top
                                triangle48_4.Left = triangle48_1.Left
                                triangle48_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' Only a found anchor opens the equation form. The later attempts run only while their
        ' earlier flags are still 0, so each release opens at most one form.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show returns immediately, so the fields below are filled while the new calculseul
            ' window is already open. Each successful release creates a new instance.
            calcul.Show()
            ' operation selects the sign used in every row. For addition the neighbour's number
            ' always comes first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first. Example: if chiffre2d is 3, the test
                ' 3 > 7 fails and the row reads 7 - 3. When the two are equal the Else branch
                ' runs, and the order makes no difference.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks a random order. Rnd returns a value from 0 up to but not
                ' including 1, so Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and 1 keeps the
                ' neighbour's number first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction and shows ":" as its
                ' sign. An operation value outside 1 to 4 sets neither the operands nor the sign
                ' of the row.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g number (chiffre3g) with this piece's d number 2,
            ' using the same ordering for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this piece's h number 4.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and in its result box,
            ' and the result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' When only row 1 is present the total box is blanked and disabled too. With at least
            ' one extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row shown gets nombrechiffre followed by " x" in its
            ' two m labels. Row 1 always gets them; rows 2 and 3 get them only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then 'si la fonction est activé
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' calcul triangle precedent dans la meme ligne
        If trg1 = 0 Then
            ' Second attempt, run only when the first found no anchor: the piece lands to the left
            ' of a placed piece, about 30 px smaller Left on the same row, so this piece's d edge
            ' meets that piece's g edge.
            For a = 1 To 61 'triangle gauche
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the g edge of the placed piece is named, because the
                                ' contact is on its left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 px window, mirrored. Example: a neighbour
                                ' at Top 200, Left 100 and a drop at Top 195, Left 64 give -5 and
                                ' 64 - 70 = -6, both in range. The piece snaps to Top 200, Left
                                ' 70.
                                If triangle48_4.Top - ctrl.Top <= 10 And triangle48_4.Top - ctrl.Top >= -10 And triangle48_4.Left - (ctrl.Left - 30) <= 10 And triangle48_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_4.Top = ctrl.Top
                                        triangle48_4.Left = ctrl.Left - 30
                                        triangle48_4.Enabled = False
                                        trg2 = 1 'indique qu'il y a un chiffre à gauche
                                        ' gauche is set to 1 only in this attempt, and this
                                        ' handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This search looks one step further left: a placed piece exactly 30 px smaller Left
            ' on the same row, read through its d edge, which touches this piece's g edge. After
            ' the snap in the example above, that is Top 200, Left 40.
            If trg2 = 1 Then
                For c = 1 To 61 'triangle droit
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then



                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        ' As in the first attempt, a d edge accepts only couleur 3
                                        ' or 4.
                                        If couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper contact works as in the first attempt: same column, exactly 53 px higher,
            ' b edge, couleur 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61 'triangle du haut
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_4.Top - 53 = ctrl3.Top And triangle48_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then 'si couleur bleu ou rouge
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap guard as before, run again against the position from this
            ' attempt.
            For h = 1 To 61 'triangle du bas
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Equation form for the second attempt. Row 1 pairs the anchor's g number (chiffre2g)
            ' with this piece's d number 2, because the touching edges are the reverse of the
            ' first attempt.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 pairs the further-left neighbour's d number (chiffre3d) with this piece's
                ' g number 7.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same upper-neighbour pairing as the first attempt, chiffre4b with
                ' 4.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The placeholder and total rules repeat those of the first attempt, driven by the
                ' set 2 flags.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The multiplier labels for rows 2 and 3 follow trd2 and trh2.
                If chiffremultiple = 1 Then 'si la fonction est activé
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'calcul triangle du dessous
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, run only when neither side attempt found an anchor: the piece goes
            ' directly below a placed piece, one row (53 px) lower in the same column. Its h edge
            ' touches that piece's b edge.
            For a = 1 To 61 'triangle gauche
                For b = 1 To 5 Step 2
                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle48_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 258,
                                ' Left 95 give 258 - 200 - 53 = 5 and 95 - 100 = -5, both within
                                ' ±10. The piece snaps to Top 253, Left 100.
                                If triangle48_4.Top - ctrl.Top - 53 <= 10 And triangle48_4.Top - ctrl.Top - 53 >= -10 And triangle48_4.Left - ctrl.Left <= 10 And triangle48_4.Left - ctrl.Left >= -10 Then
                                    ' A b edge accepts only couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then 'si couleur bleu ou rouge
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_4.Top = ctrl.Top + 53
                                        triangle48_4.Left = ctrl.Left
                                        triangle48_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_4.Top = triangle48_1.Top
                                        triangle48_4.Left = triangle48_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side contact on the new row: a placed piece exactly 30 px to the left at the
            ' same Top. Its d edge is read against this piece's g edge.
            If trg3 = 1 Then
                For c = 1 To 61 'triangle droit
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_4.Left - 30 = ctrl2.Left And triangle48_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This search checks the same row exactly 30 px to the right and reads the neighbour's
            ' g edge. The number goes to chiffre4g and is paired with this piece's d number in row
            ' 3.
            If trg3 = 1 Then
                For f = 1 To 61 'triangle du haut
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' From the snapped example at Top 253, Left 100, this needs a
                                    ' control at Top 253, Left 130.
                                    If triangle48_4.Left + 30 = ctrl3.Left And triangle48_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'si couleur bleu ou rouge
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle48_4.Top = triangle48_1.Top
                                            triangle48_4.Left = triangle48_1.Left
                                            triangle48_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard runs again for the position below the anchor.
            For h = 1 To 61 'triangle du bas
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_4.Top = ctrl4.Top And triangle48_4.Left = ctrl4.Left And ctrl4.Name <> "triangle48_4" Then

                                    triangle48_4.Enabled = True
                                    triangle48_4.Top = triangle48_1.Top
                                    triangle48_4.Left = triangle48_1.Left
                                    triangle48_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Row 1 pairs the anchor's b number (chiffre2b) with this piece's h number 4.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's d number (chiffre3d) with this piece's g number
                ' 7.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the right neighbour's g number (chiffre4g) with this piece's d
                ' number 2.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Placeholders, total and multiplier labels follow the set 3 flags, in the same
                ' way as in the earlier attempts.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then 'si la fonction est activé
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt found an anchor within ±10 px, so the piece goes back to triangle48_1's
        ' position. Paths that reject a contact or hit an overlap have already left through Exit
        ' Sub and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_4.Top = triangle48_1.Top
            triangle48_4.Left = triangle48_1.Left
        End If
        ' Each release that anchored the piece adds one to compteurtriangle, and compteur shows
        ' the new count. A release with no anchor does not change the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
