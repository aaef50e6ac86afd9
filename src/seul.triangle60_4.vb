' Handles the mouse release of the piece triangle60_4 on Panel1. It tries to snap the piece
' against a piece already placed, meaning one whose control is disabled, and accepts the join only
' when that piece's edge code, read through couleur_triangle, is one this side allows. It then
' looks for further placed neighbours on the other two sides. Three anchor cases are tried in
' turn, with trg1, trg2 and trg3 recording which one held. Each case runs only when the earlier
' ones found no anchor. Every accepted join pairs one of this piece's edge numbers with the
' neighbour's value from chiffrage and fills a row of a new calculseul form, while a refused or
' missing join sends the piece back to triangle60_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' couleur_triangle and chiffrage take their input from couleur1 and chiffre, which are set
    ''' just before each call. Their results are read back at once from couleur and from chiffreg,
    ''' chiffred or chiffreb, so each call must stay right after its assignment.
    ''' </summary>
    Private Sub triangle60_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_4.MouseUpEvent

        ' Button 2 (right) hides this piece and shows triangle60_5 in front in its place. The drop
        ' checks below do not run for triangle60_4.
        If e.button = 2 Then
            triangle60_4.Visible = False
            triangle60_5.Visible = True
            triangle60_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button that is not the right one still
        ' runs the drop checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared here and keep their values between releases, so all nine
        ' are cleared first. In each case trg marks the anchor join, and trd and trh mark the two
        ' neighbours checked after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers, set on every release because the variables are
        ' shared. chiffre1g is paired with a neighbour on the left, chiffre1d with one on the
        ' right, and chiffre1h with the piece above, whose b edge meets it.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 5

        ' Case 1 looks for a placed piece to the left, so this piece snaps 30 pixels to its right.
        ' Only the odd suffixes _1, _3 and _5 for rows 1 to 61 are scanned, which gives 183 names.
        ' triangle60_4 ends in 4, so it never appears among them.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The whole control list of Panel1 is walked for each name. A name with no control
                ' is skipped silently, and a name that matches runs the checks below once per
                ' matching control.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control is one already placed. The anchor is considered only
                        ' while this piece is held above socle1 by more than triangle1_1's height.
                        ' For example, with socle1.Top at 500 and a height of 50, Top must be
                        ' under 450.
                        If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d, which names the d edge of that placed
                            ' piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a tolerance window of 10 pixels either way around the spot
                            ' 30 to the right of the placed piece at the same Top. For example, a
                            ' ctrl.Left of 210 and a Left of 245 give 245 - 240 = 5, so the piece
                            ' snaps to 240.
                            If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left + 30) <= 10 And triangle60_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts only codes 3 and 4. Any other code inside the
                                ' window returns the piece to triangle60_1's spot and ends the
                                ' handler, and Enabled is left as it was.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' The neighbour's value for row 1, paired later with
                                    ' chiffre1g.
                                    chiffre2d = chiffred

                                    triangle60_4.Top = ctrl.Top
                                    triangle60_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is exactly what
                                    ' every scan in this handler tests for. The loop keeps going,
                                    ' so a later control in the window can run the checks again on
                                    ' the snapped position.
                                    triangle60_4.Enabled = False

                                    ' trg1 gates the two neighbour scans, the form below, and
                                    ' whether cases 2 and 3 run at all.
                                    trg1 = 1
                                Else
                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' The second neighbour for case 1 must sit exactly 30 to the right at the same Top.
        ' Positions are exact now that the snap moved the piece, so there is no tolerance here and
        ' no socle1 test.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' Its g edge is looked up, and codes 1 to 4 all accept it. Any
                                ' other code undoes the whole drop and re-enables the piece, since
                                ' the snap had disabled it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle60_4.Left + 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' Kept for row 2, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg

                                        ' trd1 decides whether row 2 of the form is filled or
                                        ' blanked with "/".
                                        trd1 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' The third neighbour for case 1 must sit exactly 53 pixels higher at the same Left. It is
        ' checked by its b edge, and only codes 2 and 4 accept.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle60_4.Top - 53 = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' Kept for row 3, where it is paired with chiffre1h.
                                        chiffre4b = chiffreb

                                        ' trh1 decides whether row 3 of the form is filled or
                                        ' blanked.
                                        trh1 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        triangle60_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over the even suffixes _2, _4 and _6. If a placed one sits at exactly this
        ' Top and Left, the drop is refused. It runs whether or not case 1 snapped, and it comes
        ' before the form is opened, so a refused drop shows no calculation. triangle60_4 is
        ' excluded by its own name.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                triangle60_4.Enabled = True

                                triangle60_4.Top = triangle60_1.Top
                                triangle60_4.Left = triangle60_1.Left
                                triangle60_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is created for each accepted drop. Timer2 is started and
            ' valide is set to "1" alongside it.
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. Value 1 keeps the anchor value first, 2 and 4 put the
            ' operand that compares greater first, and 3 uses a random order. Any other value
            ' leaves row 1's operands and sign as the form created them.
            If operation = 1 Then
                ' Text takes the numbers through implicit conversion to their string form.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Greater first, so the row does not show the smaller operand on the left. For
                ' example, with chiffre2d at 4 against chiffre1g's 7, the row shows 7 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Since Rnd lies in [0, 1), Int(2 * Rnd()
                ' + 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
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
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's g value with chiffre1d under the same four
            ' operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The same greater-first comparison, here between chiffre3g and chiffre1d.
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

            ' Row 3 pairs the upper neighbour's b value with chiffre1h.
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

            ' A row with no neighbour shows "/" in both operands and its answer box, and the box
            ' is disabled so nothing can be typed there.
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

            ' With only row 1 active there is nothing to add up, so total is blanked and disabled
            ' as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each active row get nombrechiffre
            ' followed by " x". The labels of rows blanked above are left as they were.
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

        ' Case 2 runs only when case 1 found no anchor. It looks for a placed piece to the right,
        ' snapping this piece 30 pixels to its left and reading that piece's g edge.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The same 10-pixel window, now around ctrl.Left - 30. For
                                ' example, a ctrl.Left of 300 and a Left of 265 give 265 - 270 =
                                ' -5, so the piece snaps to 270.
                                If triangle60_4.Top - ctrl.Top <= 10 And triangle60_4.Top - ctrl.Top >= -10 And triangle60_4.Left - (ctrl.Left - 30) <= 10 And triangle60_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge accepts codes 1 to 4. The reject path ends the
                                    ' handler just as it does in case 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' The neighbour's value for row 1, paired with chiffre1d,
                                        ' since this piece's d side touches it.
                                        chiffre2g = chiffreg

                                        triangle60_4.Top = ctrl.Top
                                        triangle60_4.Left = ctrl.Left - 30
                                        triangle60_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch, and nothing in
                                        ' this handler clears or reads it.
                                        gauche = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' The second neighbour for case 2 sits exactly 30 to the left. Its d edge, with code 3
            ' or 4, meets this piece's g side.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle60_4.Left - 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            ' Kept in chiffre3d for row 2, paired with chiffre1g.
                                            trd2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The third neighbour for case 2 is found as in case 1: exactly 53 above, by a b edge
            ' with code 2 or 4, stored in the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle60_4.Top - 53 = ctrl3.Top And triangle60_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The same overlap refusal on even suffixes as after case 1. It runs before the form,
            ' so a refused drop opens nothing.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                    triangle60_4.Enabled = True

                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for case 2 pair the anchor's chiffre2g with chiffre1d, the left neighbour's
            ' chiffre3d with chiffre1g, and the upper neighbour's chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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

                ' Row 2 here compares chiffre3d against chiffre1g for the greater-first orders.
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

                ' Row 3 is the same upper pairing as in case 1.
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

                ' Unused rows and total are blanked exactly as in case 1.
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

                ' The multiplier labels follow the same rule as in case 1, keyed on trd2 and trh2.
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

        ' Case 3 runs only when neither side anchor was found. It looks for a placed piece
        ' directly above, so that this piece sits 53 below it at the same Left, joined on that
        ' piece's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle60_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' This is a window of 10 pixels around ctrl.Top + 53 and
                                ' ctrl.Left. For example, a ctrl.Top of 100 and a Top of 160 give
                                ' 160 - 100 - 53 = 7, so the piece snaps to a Top of 153.
                                If triangle60_4.Top - ctrl.Top - 53 <= 10 And triangle60_4.Top - ctrl.Top - 53 >= -10 And triangle60_4.Left - ctrl.Left <= 10 And triangle60_4.Left - ctrl.Left >= -10 Then
                                    ' A b edge accepts only codes 2 and 4, matching the
                                    ' upper-neighbour checks of cases 1 and 2.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        ' The anchor value for row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle60_4.Top = ctrl.Top + 53
                                        triangle60_4.Left = ctrl.Left
                                        triangle60_4.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle60_4.Top = triangle60_1.Top
                                        triangle60_4.Left = triangle60_1.Left
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' The neighbours for case 3 are on the sides. The first sits exactly 30 to the left
            ' and is read by its d edge, with code 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle60_4.Left - 30 = ctrl2.Left And triangle60_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If


                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The second side neighbour sits exactly 30 to the right and is read by its g edge,
            ' with codes 1 to 4. Its value goes into chiffre4g, because row 3 of this case is the
            ' right side, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle60_4.Left + 30 = ctrl3.Left And triangle60_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle60_4.Top = triangle60_1.Top
                                            triangle60_4.Left = triangle60_1.Left
                                            triangle60_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap refusal comes again after the neighbours, so a refused drop never opens
            ' the form.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle60_4.Top = ctrl4.Top And triangle60_4.Left = ctrl4.Left And ctrl4.Name <> "triangle60_4" Then
                                    triangle60_4.Enabled = True

                                    triangle60_4.Top = triangle60_1.Top
                                    triangle60_4.Left = triangle60_1.Left
                                    triangle60_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows for case 3 pair the upper anchor's chiffre2b with chiffre1h, the left chiffre3d
            ' with chiffre1g, and the right chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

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

                ' Row 3 here uses chiffre4g against chiffre1d, unlike the b-edge row 3 of cases 1
                ' and 2.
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

                ' Missing side neighbours are blanked as in the other cases.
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

                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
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

        ' No case found an anchor, so the piece goes back to triangle60_1's position. Enabled is
        ' not touched, since nothing disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_4.Top = triangle60_1.Top
            triangle60_4.Left = triangle60_1.Left
        End If

        ' The counter rises once per accepted drop, whichever case held, and is shown in compteur.
        ' Refused drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
