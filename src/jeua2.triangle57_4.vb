' Handles the mouse release on the triangle57_4 piece of the jeua2 board. A right click swaps the
' piece for triangle57_5; any other release tries to attach the dropped piece to a piece already
' placed in Panel1, checks that the touching edges agree, and opens a calculseul window built from
' the matched edge numbers. Placed pieces are recognised by Enabled = False and by names of the
' form triangle<n>_<m>. Edge checks go through shared fields: couleur is read after
' couleur_triangle runs with couleur1 set, and chiffred, chiffreg and chiffreb are read after
' chiffrage runs with chiffre set. Three anchor spots are tried in order (right of a neighbour,
' left of it, below it), and each later one runs only if the earlier ones did not snap. A mismatch
' or an occupied spot sends the piece back to triangle57_1's position, while a full success raises
' the counter shown in compteur.
Imports AxTransPicture

Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The flags, edge numbers, lookup keys and loop variables used here are not declared in this
    ''' handler, so their values outlive each call. This is why the flags are cleared at the start
    ''' of every drop and why each lookup key is written just before the call that reads it.
    ''' </summary>
    Private Sub triangle57_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle57_4.MouseUpEvent
        ' A right-click swaps this piece for triangle57_5. The placement tests below do not run for
        ' triangle57_4.
        If e.button = 2 Then
            triangle57_4.Visible = False
            triangle57_5.Visible = True
            ' BringToFront puts the swapped-in piece on top of the z-order so it is not hidden
            ' behind overlapping controls in Panel1.
            triangle57_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. A middle-button release (button 4) still
        ' runs the placement tests below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' These are the fixed edge numbers of this piece. chiffre1g is paired with a neighbour on
        ' the left, chiffre1d with a neighbour on the right, and chiffre1h with a neighbour 53 px
        ' above. For example, a neighbour on the left shows its d value opposite 6.
        chiffre1g = 6 : chiffre1d = 1 : chiffre1h = 3

        'test triangle haut gauche
        For a = 1 To 61
            ' Step 2 limits anchor candidates to the odd suffixes _1, _3 and _5, so triangle57_4,
            ' whose suffix is even, is never its own anchor. Each built name is compared against
            ' every control in Panel1, giving 61 × 3 full walks of the control list per block.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) can be anchors, and only while the
                        ' dropped piece is above socle1 by at least one triangle height. For
                        ' example, with socle1.Top = 400 and a height of 53, the piece's Top must
                        ' be 346 or less.
                        If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" yields "12_3" and couleur1 becomes "coul12_3d". The
                            ' trailing letter selects the neighbour side; here it is d, whose
                            ' number is later paired with chiffre1g.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must already be
                            ' set. The call runs for every placed candidate, even one far from the
                            ' drop point.
                            couleur_triangle()

                            ' This accepts a drop within ±10 px of the spot 30 px right of the
                            ' candidate. A neighbour at Left 100, Top 200 accepts any drop with
                            ' Left 120–140 and Top 190–210, and the piece then snaps to Left 130,
                            ' Top 200.
                            If triangle57_4.Top - ctrl.Top <= 10 And triangle57_4.Top - ctrl.Top >= -10 And triangle57_4.Left - (ctrl.Left + 30) <= 10 And triangle57_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only couleur 3 or 4 accepts this pairing. Any other value sends
                                ' the piece to triangle57_1's position and leaves the handler
                                ' before the overlap test, the window and the counter.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre takes the same key as couleur1, and chiffred is read
                                    ' only after chiffrage, so the key must be written before the
                                    ' call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap to the exact offset matters because the later edge
                                    ' and overlap checks compare positions with =, not with a
                                    ' tolerance.
                                    triangle57_4.Top = ctrl.Top
                                    triangle57_4.Left = ctrl.Left + 30
                                    ' The scans in this handler treat Enabled = False as placed,
                                    ' so this marks the piece as occupying its spot.
                                    triangle57_4.Enabled = False

                                    ' The loop keeps scanning after a snap, so a later candidate
                                    ' within range can move the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'test triangle haut droit
        If trg1 = 1 Then
            ' With the piece fixed right of its anchor, this block looks for a second placed
            ' neighbour exactly 30 px further right at the same Top. That neighbour's g value
            ' meets this piece's right edge (chiffre1d).
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix g is used because this neighbour lies to the right of the
                                ' piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is enough because the anchor snap put the piece
                                ' on grid. For example, a piece at Left 130 needs this neighbour
                                ' at Left 160 and the same Top.
                                If triangle57_4.Left + 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then


                                    ' Any couleur from 1 to 4 passes. Any other value returns the
                                    ' piece to triangle57_1's position and re-enables it, since
                                    ' the anchor snap had disabled it, and no window opens.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' This value is kept for the second row of the calculation
                                        ' window.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        triangle57_4.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        'test triangle bas haut
        If trg1 = 1 Then
            ' The third edge is checked through a placed neighbour exactly 53 px above at the same
            ' Left. Its b value is paired with chiffre1h.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, a piece snapped to Top 253 needs this neighbour at
                                ' Top 200 and the same Left.
                                If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then


                                    ' Only couleur 2 or 4 accepts a vertical pairing. Any other
                                    ' value undoes the placement and exits the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        triangle57_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap test runs whatever trg1 holds and covers the even suffixes _2, _4 and _6. A
        ' placed even-suffixed piece at exactly this position means the spot is taken, so the
        ' piece goes back and the handler ends with no window and no count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                'test triangle droite
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name check is needed because triangle57_4 is itself
                            ' even-suffixed and, after a snap, disabled at this very position, so
                            ' without it every successful snap would be rejected.
                            If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then


                                ' Re-enabling removes the placed mark set by the snap before the
                                ' piece returns to triangle57_1's position.
                                triangle57_4.Enabled = True
                                triangle57_4.Top = triangle57_1.Top
                                triangle57_4.Left = triangle57_1.Left
                                triangle57_4.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The window is built only for the right-of-neighbour anchor. Reaching this point means
        ' the overlap test found the spot free.
        If trg1 = 1 Then

            ' A new calculseul form is created on every successful drop. Show is modeless, so the
            ' handler goes on filling the form's labels after the form appears.
            Dim CalcSeul1 As calculseul = New calculseul
            CalcSeul1.Show()

            ' Row 1 pairs the anchor's chiffre2d with this piece's chiffre1g, and operation picks
            ' the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other operation value leaves row 1
            ' untouched.
            If operation = 1 Then
                CalcSeul1.chiffre1.Text = chiffre2d
                CalcSeul1.chiffre2.Text = chiffre1g
                CalcSeul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number is placed first, so 2 and 6 display as 6 then 2.
                ' Equal values take the Else branch, which gives the same display.
                If chiffre2d > chiffre1g Then
                    CalcSeul1.chiffre1.Text = chiffre2d
                    CalcSeul1.chiffre2.Text = chiffre1g
                Else
                    CalcSeul1.chiffre1.Text = chiffre1g
                    CalcSeul1.chiffre2.Text = chiffre2d
                End If
                CalcSeul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is always 1 or 2 because Rnd returns values in [0, 1). For
                ' example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first, so the order
                ' of the two factors is left to chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    CalcSeul1.chiffre1.Text = chiffre2d
                    CalcSeul1.chiffre2.Text = chiffre1g
                Else
                    CalcSeul1.chiffre1.Text = chiffre1g
                    CalcSeul1.chiffre2.Text = chiffre2d
                End If
                CalcSeul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    CalcSeul1.chiffre1.Text = chiffre2d
                    CalcSeul1.chiffre2.Text = chiffre1g
                Else
                    CalcSeul1.chiffre1.Text = chiffre1g
                    CalcSeul1.chiffre2.Text = chiffre2d
                End If
                CalcSeul1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the extra right-hand neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    CalcSeul1.chiffre3.Text = chiffre3g
                    CalcSeul1.chiffre4.Text = chiffre1d
                    CalcSeul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        CalcSeul1.chiffre3.Text = chiffre3g
                        CalcSeul1.chiffre4.Text = chiffre1d
                    Else
                        CalcSeul1.chiffre3.Text = chiffre1d
                        CalcSeul1.chiffre4.Text = chiffre3g
                    End If
                    CalcSeul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each x row draws its own random order, so rows 1 and 2 can come out in
                    ' different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        CalcSeul1.chiffre3.Text = chiffre3g
                        CalcSeul1.chiffre4.Text = chiffre1d
                    Else
                        CalcSeul1.chiffre3.Text = chiffre1d
                        CalcSeul1.chiffre4.Text = chiffre3g
                    End If
                    CalcSeul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        CalcSeul1.chiffre3.Text = chiffre3g
                        CalcSeul1.chiffre4.Text = chiffre1d
                    Else
                        CalcSeul1.chiffre3.Text = chiffre1d
                        CalcSeul1.chiffre4.Text = chiffre3g
                    End If
                    CalcSeul1.signe2.Text = ":"
                End If
            End If


            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, again with the larger
            ' number first for - and :.
            If trh1 = 1 Then
                If operation = 1 Then
                    CalcSeul1.chiffre5.Text = chiffre4b
                    CalcSeul1.chiffre6.Text = chiffre1h
                    CalcSeul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        CalcSeul1.chiffre5.Text = chiffre4b
                        CalcSeul1.chiffre6.Text = chiffre1h
                    Else
                        CalcSeul1.chiffre5.Text = chiffre1h
                        CalcSeul1.chiffre6.Text = chiffre4b
                    End If
                    CalcSeul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        CalcSeul1.chiffre5.Text = chiffre4b
                        CalcSeul1.chiffre6.Text = chiffre1h
                    Else
                        CalcSeul1.chiffre5.Text = chiffre1h
                        CalcSeul1.chiffre6.Text = chiffre4b
                    End If
                    CalcSeul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        CalcSeul1.chiffre5.Text = chiffre4b
                        CalcSeul1.chiffre6.Text = chiffre1h
                    Else
                        CalcSeul1.chiffre5.Text = chiffre1h
                        CalcSeul1.chiffre6.Text = chiffre4b
                    End If
                    CalcSeul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its answer box,
            ' and that box is disabled.
            If trd1 = 0 Then

                CalcSeul1.chiffre3.Text = "/"
                CalcSeul1.chiffre4.Text = "/"
                CalcSeul1.resultat2.Text = "/"
                CalcSeul1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                CalcSeul1.chiffre5.Text = "/"
                CalcSeul1.chiffre6.Text = "/"
                CalcSeul1.resultat3.Text = "/"
                CalcSeul1.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra rows are empty. With even one extra
            ' row present it stays enabled.
            If trd1 = 0 And trh1 = 0 Then

                CalcSeul1.total.Text = "/"
                CalcSeul1.total.Enabled = False

            End If

            ' With chiffremultiple = 1 each filled row gets a prefix such as "5 x" for
            ' nombrechiffre 5. m1 and m2 always get it, while m3–m6 get it only for rows that have
            ' a neighbour.
            If chiffremultiple = 1 Then 'si l'option "multiples de "="é grisé"

                CalcSeul1.m1.Text = nombrechiffre & " x"
                CalcSeul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    CalcSeul1.m3.Text = nombrechiffre & " x"
                    CalcSeul1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    CalcSeul1.m5.Text = nombrechiffre & " x"
                    CalcSeul1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        ' The second anchor is tried only when the right-of-neighbour snap did not happen. The
        ' piece must now sit 30 px left of a placed candidate, whose g value meets this piece's
        ' right edge (chiffre1d).
        If trg1 = 0 Then


            'test triangle haut gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same socle1 height guard applies here, so a drop too low never
                            ' anchors.
                            If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Suffix g is used because the candidate lies to the right of the
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This accepts a drop within ±10 px of the spot 30 px left of the
                                ' candidate. A neighbour at Left 100, Top 200 accepts Left 60–80
                                ' and Top 190–210, and the piece snaps to Left 70.
                                If triangle57_4.Top - ctrl.Top <= 10 And triangle57_4.Top - ctrl.Top >= -10 And triangle57_4.Left - (ctrl.Left - 30) <= 10 And triangle57_4.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Any couleur from 1 to 4 accepts this anchor.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle57_4.Top = ctrl.Top
                                        triangle57_4.Left = ctrl.Left - 30
                                        triangle57_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1


                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'test triangle haut droit
            If trg2 = 1 Then
                ' With the piece left of its anchor, the second edge is a placed neighbour exactly
                ' 30 px further left. Its d value meets chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' For example, a piece snapped to Left 70 needs this neighbour
                                    ' at Left 40 and the same Top.
                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then


                                        ' A d side accepts only couleur 3 or 4, as in the first
                                        ' anchor's test.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test triangle bas haut
            If trg2 = 1 Then
                ' The upper edge is tested as for the first anchor, with the result going to trh2.
                ' chiffre4b can be shared with that path because only one of the two paths runs
                ' per drop.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle57_4.Top - 53 = ctrl3.Top And triangle57_4.Left = ctrl3.Left Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If



            ' The same overlap test is repeated here because this anchor snaps to a different spot
            ' than the first one.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'test triangle droite
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then


                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' In this window, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim CalcSeul2 As calculseul = New calculseul
                CalcSeul2.Show()

                ' Sign choice, larger-first ordering for - and :, and the random order for x
                ' follow the same rules as in CalcSeul1.
                If operation = 1 Then
                    CalcSeul2.chiffre1.Text = chiffre2g
                    CalcSeul2.chiffre2.Text = chiffre1d
                    CalcSeul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        CalcSeul2.chiffre1.Text = chiffre2g
                        CalcSeul2.chiffre2.Text = chiffre1d
                    Else
                        CalcSeul2.chiffre1.Text = chiffre1d
                        CalcSeul2.chiffre2.Text = chiffre2g
                    End If
                    CalcSeul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The result is always 1 or 2, as explained for the first window.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        CalcSeul2.chiffre1.Text = chiffre2g
                        CalcSeul2.chiffre2.Text = chiffre1d
                    Else
                        CalcSeul2.chiffre1.Text = chiffre1d
                        CalcSeul2.chiffre2.Text = chiffre2g
                    End If
                    CalcSeul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        CalcSeul2.chiffre1.Text = chiffre2g
                        CalcSeul2.chiffre2.Text = chiffre1d
                    Else
                        CalcSeul2.chiffre1.Text = chiffre1d
                        CalcSeul2.chiffre2.Text = chiffre2g
                    End If
                    CalcSeul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        CalcSeul2.chiffre3.Text = chiffre3d
                        CalcSeul2.chiffre4.Text = chiffre1g
                        CalcSeul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            CalcSeul2.chiffre3.Text = chiffre3d
                            CalcSeul2.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul2.chiffre3.Text = chiffre1g
                            CalcSeul2.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            CalcSeul2.chiffre3.Text = chiffre3d
                            CalcSeul2.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul2.chiffre3.Text = chiffre1g
                            CalcSeul2.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            CalcSeul2.chiffre3.Text = chiffre3d
                            CalcSeul2.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul2.chiffre3.Text = chiffre1g
                            CalcSeul2.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        CalcSeul2.chiffre5.Text = chiffre4b
                        CalcSeul2.chiffre6.Text = chiffre1h
                        CalcSeul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            CalcSeul2.chiffre5.Text = chiffre4b
                            CalcSeul2.chiffre6.Text = chiffre1h
                        Else
                            CalcSeul2.chiffre5.Text = chiffre1h
                            CalcSeul2.chiffre6.Text = chiffre4b
                        End If
                        CalcSeul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            CalcSeul2.chiffre5.Text = chiffre4b
                            CalcSeul2.chiffre6.Text = chiffre1h
                        Else
                            CalcSeul2.chiffre5.Text = chiffre1h
                            CalcSeul2.chiffre6.Text = chiffre4b
                        End If
                        CalcSeul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            CalcSeul2.chiffre5.Text = chiffre4b
                            CalcSeul2.chiffre6.Text = chiffre1h
                        Else
                            CalcSeul2.chiffre5.Text = chiffre1h
                            CalcSeul2.chiffre6.Text = chiffre4b
                        End If
                        CalcSeul2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no second or third neighbour get "/" placeholders, and their answer
                ' boxes are disabled as in CalcSeul1.
                If trd2 = 0 Then

                    CalcSeul2.chiffre3.Text = "/"
                    CalcSeul2.chiffre4.Text = "/"
                    CalcSeul2.resultat2.Text = "/"
                    CalcSeul2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    CalcSeul2.chiffre5.Text = "/"
                    CalcSeul2.chiffre6.Text = "/"
                    CalcSeul2.resultat3.Text = "/"
                    CalcSeul2.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then

                    CalcSeul2.total.Text = "/"
                    CalcSeul2.total.Enabled = False

                End If

                ' Prefixes are added only to rows that were actually filled.
                If chiffremultiple = 1 Then 'si l'option "multiples de "="é grisé"

                    CalcSeul2.m1.Text = nombrechiffre & " x"
                    CalcSeul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        CalcSeul2.m3.Text = nombrechiffre & " x"
                        CalcSeul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        CalcSeul2.m5.Text = nombrechiffre & " x"
                        CalcSeul2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' The third anchor is tried only when both horizontal anchors failed. The piece must sit
        ' 53 px below a placed candidate at the same Left, and the candidate's b value meets
        ' chiffre1h.
        If trg1 = 0 And trg2 = 0 Then


            'test triangle haut gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle57_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Suffix b selects the candidate's lower side, which faces this
                                ' piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' A neighbour at Left 100, Top 200 accepts Top 243–263 and Left
                                ' 90–110, and the snap then puts the piece at Top 253, Left 100.
                                If triangle57_4.Top - ctrl.Top - 53 <= 10 And triangle57_4.Top - ctrl.Top - 53 >= -10 And triangle57_4.Left - ctrl.Left <= 10 And triangle57_4.Left - ctrl.Left >= -10 Then

                                    ' Only couleur 2 or 4 accepts a vertical pairing, matching the
                                    ' upper-edge tests of the other anchors.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle57_4.Top = ctrl.Top + 53
                                        triangle57_4.Left = ctrl.Left
                                        triangle57_4.Enabled = False

                                        ' Unlike the second anchor, this path leaves gauche as it
                                        ' was.
                                        trg3 = 1

                                    Else
                                        triangle57_4.Top = triangle57_1.Top
                                        triangle57_4.Left = triangle57_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'test triangle haut droit
            If trg3 = 1 Then
                ' This block looks for a neighbour exactly 30 px to the left whose d side is
                ' paired with chiffre1g. The results go to chiffre3d and trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle57_4.Left - 30 = ctrl2.Left And triangle57_4.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            'test triangle haut gauche
            If trg3 = 1 Then
                ' This block looks for a placed neighbour exactly 30 px to the right (Left + 30)
                ' and reads its g side, paired with chiffre1d. The result goes to chiffre4g and
                ' trh3, so row 3 of this window is a horizontal pairing.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle57_4.Left + 30 = ctrl3.Left And triangle57_4.Top = ctrl3.Top Then


                                        ' Any couleur from 1 to 4 accepts a g side, as in the
                                        ' other g-side tests.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle57_4.Top = triangle57_1.Top
                                            triangle57_4.Left = triangle57_1.Left
                                            triangle57_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the below-anchor spot before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    'test triangle droite
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle57_4.Top = ctrl4.Top And triangle57_4.Left = ctrl4.Left And ctrl4.Name <> "triangle57_4" Then

                                    triangle57_4.Enabled = True
                                    triangle57_4.Top = triangle57_1.Top
                                    triangle57_4.Left = triangle57_1.Left
                                    triangle57_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In the below-anchor window, row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim CalcSeul3 As calculseul = New calculseul
                CalcSeul3.Show()

                If operation = 1 Then
                    CalcSeul3.chiffre1.Text = chiffre2b
                    CalcSeul3.chiffre2.Text = chiffre1h
                    CalcSeul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        CalcSeul3.chiffre1.Text = chiffre2b
                        CalcSeul3.chiffre2.Text = chiffre1h
                    Else
                        CalcSeul3.chiffre1.Text = chiffre1h
                        CalcSeul3.chiffre2.Text = chiffre2b
                    End If
                    CalcSeul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The order of the two factors is again 1 or 2 at random.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        CalcSeul3.chiffre1.Text = chiffre2b
                        CalcSeul3.chiffre2.Text = chiffre1h
                    Else
                        CalcSeul3.chiffre1.Text = chiffre1h
                        CalcSeul3.chiffre2.Text = chiffre2b
                    End If
                    CalcSeul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        CalcSeul3.chiffre1.Text = chiffre2b
                        CalcSeul3.chiffre2.Text = chiffre1h
                    Else
                        CalcSeul3.chiffre1.Text = chiffre1h
                        CalcSeul3.chiffre2.Text = chiffre2b
                    End If
                    CalcSeul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        CalcSeul3.chiffre3.Text = chiffre3d
                        CalcSeul3.chiffre4.Text = chiffre1g
                        CalcSeul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            CalcSeul3.chiffre3.Text = chiffre3d
                            CalcSeul3.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul3.chiffre3.Text = chiffre1g
                            CalcSeul3.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            CalcSeul3.chiffre3.Text = chiffre3d
                            CalcSeul3.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul3.chiffre3.Text = chiffre1g
                            CalcSeul3.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            CalcSeul3.chiffre3.Text = chiffre3d
                            CalcSeul3.chiffre4.Text = chiffre1g
                        Else
                            CalcSeul3.chiffre3.Text = chiffre1g
                            CalcSeul3.chiffre4.Text = chiffre3d
                        End If
                        CalcSeul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 here uses chiffre4g and chiffre1d, not the vertical pair used by the other
                ' two windows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        CalcSeul3.chiffre5.Text = chiffre4g
                        CalcSeul3.chiffre6.Text = chiffre1d
                        CalcSeul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            CalcSeul3.chiffre5.Text = chiffre4g
                            CalcSeul3.chiffre6.Text = chiffre1d
                        Else
                            CalcSeul3.chiffre5.Text = chiffre1d
                            CalcSeul3.chiffre6.Text = chiffre4g
                        End If
                        CalcSeul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            CalcSeul3.chiffre5.Text = chiffre4g
                            CalcSeul3.chiffre6.Text = chiffre1d
                        Else
                            CalcSeul3.chiffre5.Text = chiffre1d
                            CalcSeul3.chiffre6.Text = chiffre4g
                        End If
                        CalcSeul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            CalcSeul3.chiffre5.Text = chiffre4g
                            CalcSeul3.chiffre6.Text = chiffre1d
                        Else
                            CalcSeul3.chiffre5.Text = chiffre1d
                            CalcSeul3.chiffre6.Text = chiffre4g
                        End If
                        CalcSeul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no second or third neighbour again get "/" placeholders and disabled
                ' answer boxes.
                If trd3 = 0 Then

                    CalcSeul3.chiffre3.Text = "/"
                    CalcSeul3.chiffre4.Text = "/"
                    CalcSeul3.resultat2.Text = "/"
                    CalcSeul3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    CalcSeul3.chiffre5.Text = "/"
                    CalcSeul3.chiffre6.Text = "/"
                    CalcSeul3.resultat3.Text = "/"
                    CalcSeul3.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    CalcSeul3.total.Text = "/"
                    CalcSeul3.total.Enabled = False

                End If

                ' Prefixes follow the same rule as the other windows, applied only to filled rows.
                If chiffremultiple = 1 Then 'si l'option "multiples de "="é grisé"

                    CalcSeul3.m1.Text = nombrechiffre & " x"
                    CalcSeul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        CalcSeul3.m3.Text = nombrechiffre & " x"
                        CalcSeul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        CalcSeul3.m5.Text = nombrechiffre & " x"
                        CalcSeul3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' No anchor was within range, so the piece returns to triangle57_1's position. Nothing on
        ' this path disabled it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle57_4.Top = triangle57_1.Top
            triangle57_4.Left = triangle57_1.Left
        End If

        ' One successful drop adds one to compteurtriangle, and compteur shows the running total.
        ' The early exits for a colour mismatch or an occupied spot never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
