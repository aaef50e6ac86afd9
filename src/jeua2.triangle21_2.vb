' Handles the mouse release on the piece triangle21_2 of the jeua2 form: a right click swaps it
' for triangle21_3, and any other button tries to snap it beside a piece already locked in Panel1.
' A locked piece is a control named triangleN_1, triangleN_3 or triangleN_5 whose Enabled is
' False. Three placements are tried in a fixed order, each only if the earlier ones found nothing:
' 30 pixels right of a piece, 30 pixels left, then 53 pixels below. After a snap, further locked
' neighbours touching the new spot are checked, and a colour mismatch or an overlap sends the
' piece back to triangle21_1's position and ends the handler. A successful snap opens a calculseul
' form filled with one to three number pairs according to the shared operation value, and raises
' the placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works entirely through class-level state: it resets and sets the trg, trd and trh flags,
    ''' writes couleur1 and chiffre before calling couleur_triangle() and chiffrage(), and reads
    ''' couleur, chiffreg, chiffred and chiffreb after those calls. Every rejection path ends with
    ''' Exit Sub, so no calculseul form is shown and the counter is not raised.
    ''' </summary>
    Private Sub triangle21_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_2.MouseUpEvent

        ' Button 2 (right) swaps the visible piece to triangle21_3. The placement checks below do
        ' not run for triangle21_2.
        If e.button = 2 Then
            triangle21_2.Visible = False
            triangle21_3.Visible = True
            ' Moving triangle21_3 to the front of the z-order keeps it from being hidden behind
            ' other pieces in the same area.
            triangle21_3.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. Other buttons besides 2 leave it unchanged but
        ' still fall through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are class fields, not locals, so they must be cleared on every release.
        ' Otherwise a previous drop's values would open the calculation form or fill pairs for
        ' neighbours that no longer touch this piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this piece's three sides. Each is paired with the value read
        ' from a matching side of a neighbour when the calculation form is filled.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 5
        ' a runs from 1 to 61 and b over 1, 3 and 5, so the candidate names are triangle1_1,
        ' triangle1_3, triangle1_5, up to triangle61_5. Panel1.Controls is scanned for each name.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    ' A candidate must be disabled, meaning already locked. triangle21_2 must also
                    ' have been dropped above socle1's top by at least the height of triangle1_1,
                    ' so drops at or below that line never snap.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then

                        ' "triangle" is eight characters, so Mid from position 9 keeps only the
                        ' numeric suffix. For example, triangle7_3 gives "7_3", and couleur1
                        ' becomes "coul7_3d". The length of 12 just covers any suffix.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur1 is set before this call, and couleur is tested only after the
                        ' position check below passes.
                        couleur_triangle()
                        ' This tests whether the drop lies within 10 pixels of the spot 30 pixels
                        ' right of ctrl. For example, with ctrl at Top 100, Left 200 and a drop at
                        ' Top 105, Left 236, the differences are 5 and 236 - 230 = 6, so the test
                        ' passes.
                        If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left + 30) <= 10 And triangle21_2.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only couleur 1 or 4 accepts a piece on this side. Any other value
                            ' rejects the drop outright, even though the position matched.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                ' chiffre holds the same key as couleur1. chiffred is read right
                                ' after this call and kept in chiffre2d for the first pair.
                                chiffrage()

                                chiffre2d = chiffred
                                ' This snaps to the exact spot, Top equal to ctrl's and Left 30
                                ' pixels further right. The neighbour and overlap tests below
                                ' compare with strict equality, so they rely on this exact
                                ' alignment.
                                triangle21_2.Top = ctrl.Top
                                triangle21_2.Left = ctrl.Left + 30

                                ' Disabling the piece marks it as locked, in the same way the
                                ' searches here recognise other locked pieces. Any rejection after
                                ' this point must set Enabled back to True.
                                triangle21_2.Enabled = False
                                trg1 = 1
                            Else
                                ' On a colour mismatch the piece returns to triangle21_1's
                                ' position, and no later placement or neighbour check runs.
                                triangle21_2.Top = triangle21_1.Top
                                triangle21_2.Left = triangle21_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, this looks for a locked piece exactly 30 pixels further right on the same
        ' row, whose other side would also touch triangle21_2. Its "g" key is checked.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses exact equality, not the 10-pixel tolerance, because
                                ' triangle21_2 has already been aligned to the grid by the snap.
                                If triangle21_2.Left + 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                    ' This side accepts couleur 3 or 4. On a match, chiffreg
                                    ' becomes chiffre3g for the second pair and trd1 turns that
                                    ' pair on.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' Enabled is restored because the snap above disabled the
                                        ' piece. The trg1 flag stays at 1, but Exit Sub prevents
                                        ' it from being used.
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next ' ctrl2
                Next ' d
            Next ' c

        End If
        ' This looks for a locked piece exactly 53 pixels above on the same column, using its "b"
        ' key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                    ' This side accepts couleur 2 or 4. On a match, chiffreb feeds
                                    ' chiffre4b for the third pair and trh1 turns that pair on.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A mismatch with the piece above undoes the snap in the
                                        ' same way as a mismatch on the right neighbour.
                                        triangle21_2.Top = triangle21_1.Top
                                        triangle21_2.Left = triangle21_1.Left
                                        triangle21_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next ' ctrl3
                Next ' g
            Next ' f
        End If

        ' This overlap test uses the even-numbered names, triangleN_2, _4 and _6. It runs even
        ' when no snap happened in this branch, so any locked piece sitting exactly where
        ' triangle21_2 now is sends it back.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle21_2 is itself one of the even names and is disabled after a
                            ' snap, so without the name check it would always overlap itself and
                            ' be rejected.
                            If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                triangle21_2.Enabled = True
                                triangle21_2.Top = triangle21_1.Top
                                triangle21_2.Left = triangle21_1.Left
                                ' This check runs after the overlap test, so a piece rejected for
                                ' overlapping never opens the calculation form or raises the
                                ' counter.
                                triangle21_2.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next ' ctrl4
            Next ' i
        Next ' h

        If trg1 = 1 Then
            ' A new calculseul form is created and shown before it is filled, so each successful
            ' snap opens its own window.
            Dim calcul As New calculseul()
            calcul.Show()
            ' For operation 1, the neighbour's value comes first and this piece's own value
            ' second, joined by "+".
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the larger value is placed first. For example, with chiffre2d 3
                ' and chiffre1g 2, chiffre1 shows 3 and chiffre2 shows 2. With equal values the
                ' Else branch runs, which gives the same display.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2, which puts this piece's value first.
                ' Randomize reseeds the generator on every call.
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
                ' For division, the larger value is also placed first, following the same rule as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second pair is filled only when the right-hand neighbour matched. It uses the
            ' same operation rules, with chiffre3g against this piece's chiffre1d.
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
            ' The third pair is filled only when the piece above matched. It pairs chiffre4b with
            ' this piece's chiffre1h.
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
            ' Unused pairs are shown as "/", and their result box is disabled so it cannot be
            ' filled in.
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
            ' The total box is disabled only when both extra pairs are missing, which leaves a
            ' single pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets the nombrechiffre prefix in m1
            ' to m6. Prefixes are added only for the pairs actually filled.
            If chiffremultiple = 1 Then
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
        ' This second placement is tried only if the right-hand snap did not happen. It mirrors
        ' the first placement, with the piece sitting 30 pixels left of a locked piece and tested
        ' against that piece's "g" key.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The target spot is 30 pixels left of ctrl, within a 10-pixel
                            ' tolerance. For example, with ctrl at Left 200, a drop at Left 165
                            ' gives 165 - 170 = -5, which passes.
                            If triangle21_2.Top - ctrl.Top <= 10 And triangle21_2.Top - ctrl.Top >= -10 And triangle21_2.Left - (ctrl.Left - 30) <= 10 And triangle21_2.Left - (ctrl.Left - 30) >= -10 Then
                                ' The left side accepts couleur 3 or 4. chiffreg is kept in
                                ' chiffre2g for the first pair.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                    chiffrage()

                                    chiffre2g = chiffreg
                                    triangle21_2.Top = ctrl.Top
                                    triangle21_2.Left = ctrl.Left - 30

                                    triangle21_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this path and is never cleared in
                                    ' this handler.
                                    gauche = 1
                                Else
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ' ctrl
                Next ' b
            Next ' a


            ' After a left snap, this looks for a locked piece exactly 30 pixels further left,
            ' using its "d" key, which must have couleur 1 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If

                            End If

                        Next ' ctrl2


                    Next ' d

                Next ' c

            End If
            ' This check for a piece above is the same as in the first placement: 53 pixels up,
            ' "b" key, couleur 2 or 4, feeding chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle21_2.Top - 53 = ctrl3.Top And triangle21_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next ' ctrl3
                    Next ' g
                Next ' f
            End If

            ' This repeats the overlap test after the left-hand placement. It must run before the
            ' form is shown for the same reason as in the first placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next ' ctrl4
                Next ' i
            Next ' h
            ' This form fill mirrors the first placement. Here the first pair uses chiffre2g
            ' against chiffre1d, because this piece's other side now faces the locked piece.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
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
                ' The second pair uses the far-left neighbour's chiffre3d against this piece's
                ' chiffre1g.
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
                ' The third pair, from the piece above, reuses chiffre4b and chiffre1h exactly as
                ' in the first placement.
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
                ' The rules for the "/" fields and the total box are the same as in the first
                ' placement, driven by trd2 and trh2.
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
                ' The prefixes for a multiple count follow the same per-pair rule as above.
                If chiffremultiple = 1 Then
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
        ' This third placement runs only when neither side snap happened, and puts the piece 53
        ' pixels below a locked piece, tested against its "b" key.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle21_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()

                            ' This tests whether the drop is within 10 pixels of the spot 53
                            ' pixels below ctrl. For example, with ctrl at Top 100 and Left 200, a
                            ' drop at Top 160 and Left 195 gives 160 - 100 - 53 = 7 and -5, so the
                            ' test passes.
                            If triangle21_2.Top - ctrl.Top - 53 <= 10 And triangle21_2.Top - ctrl.Top - 53 >= -10 And triangle21_2.Left - ctrl.Left <= 10 And triangle21_2.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                    chiffrage()

                                    chiffre2b = chiffreb
                                    ' This snaps the piece to exactly 53 pixels below ctrl, in the
                                    ' same column, so the neighbour tests below can use strict
                                    ' equality.
                                    triangle21_2.Top = ctrl.Top + 53
                                    triangle21_2.Left = ctrl.Left
                                    triangle21_2.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ' ctrl
                Next ' b
            Next ' a

            ' Below a piece, this looks for a locked piece exactly 30 pixels to the left, using
            ' its "d" key with couleur 1 or 4. The value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_2.Left - 30 = ctrl2.Left And triangle21_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next ' ctrl2

                    Next ' d

                Next ' c
            End If
            ' This looks for a locked piece exactly 30 pixels to the right, using its "g" key with
            ' couleur 3 or 4. Here the value goes into chiffre4g rather than chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_2.Left + 30 = ctrl3.Left And triangle21_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle21_2.Top = triangle21_1.Top
                                            triangle21_2.Left = triangle21_1.Left
                                            triangle21_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next ' ctrl3
                    Next ' g
                Next ' f
            End If
            ' This is the same overlap test, repeated for the placement below before any form is
            ' shown.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_2.Top = ctrl4.Top And triangle21_2.Left = ctrl4.Left And ctrl4.Name <> "triangle21_2" Then
                                    triangle21_2.Enabled = True
                                    triangle21_2.Top = triangle21_1.Top
                                    triangle21_2.Left = triangle21_1.Left
                                    triangle21_2.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next ' ctrl4
                Next ' i

            Next ' h
            ' The first pair now uses chiffre2b against this piece's chiffre1h. The operation
            ' rules are identical to the two side placements.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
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
                ' The second pair uses the left neighbour's chiffre3d against chiffre1g.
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
                ' The third pair uses the right neighbour's chiffre4g against chiffre1d.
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
                ' The rules for the "/" fields and the total box are applied again, driven by trd3
                ' and trh3.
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
                If chiffremultiple = 1 Then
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
        ' If no placement snapped, the drop is returned to triangle21_1's position. A rejected
        ' drop never reaches this line, because it has already left the handler.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle21_2.Top = triangle21_1.Top
            triangle21_2.Left = triangle21_1.Left

        End If
        ' The counter grows by one for each accepted drop, and compteur displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
